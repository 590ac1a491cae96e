' Represents one experiment column as a stored record. It tracks the column's usage, value type,
' lifecycle state, score and place in an improvement chain, and it holds per-data-set statistics
' objects plus lazily loaded links to its experiment, project data table, source task and input
' columns. Values arrive through the Update*Statistics calls and are closed out by
' FinalizeStatistics. Neural model contributions, output contributions and potentials feed
' UpdateScore, which combines them through UpdateScore_Input into the stored score and basis
' string. The setters, UpdateScore and garbage collection share one pattern: take a record lock
' with refresh, change a field only if it differs, call HandleChange, and release the lock in
' Finally. The shared functions at the end build the SQL that other code uses to select, count and
' rank these rows, and the Storage overrides keep the table's columns, indices and relationship in
' step with the field list.
Imports System.Reflection
Imports clsDPDataAllocation
Imports clsDPDatabaseAccess

Friend Class clsDPExperimentColumn
  Inherits clsDPObject

  'DataPrism Experiment Column class 
  '10/29/09 - Created


  Public Enum ColumnStateEnum
    ''' <summary>
    ''' The numeric order of these states matters because code compares them with &lt; and &gt;=.
    ''' Statistics updates stop at MultiPassStatisticsAvailable, SetState starts rescoring at
    ''' SinglePassStatisticsAvailable, and the queries select rows with State &gt;= ValuesAvailable,
    ''' so any new state has to fit that ordering.
    ''' </summary>
    Unavailable = 0 'All values are not currently known
    ValuesAvailable = 1 'Values are known for all points, but neither variance nor mean
    SinglePassStatisticsAvailable = 2 'Variance, mean and deviation have been calculated using 1 pass
    MultiPassStatisticsAvailable = 3 'Variance, mean and deviation have been calculated using multiple passes
    ''' <summary>
    ''' GarbageCollected is terminal because SetState refuses to move a column out of it. The
    ''' availability queries exclude it with State &lt; GarbageCollected, but the counting queries
    ''' that only test State &gt;= ValuesAvailable still include it because it is numerically
    ''' higher.
    ''' </summary>
    GarbageCollected = 4 'This column was garbage collected - all column data has been discarded due to extreme reversion
  End Enum

  ''' <summary>
  ''' Indexed by ColumnStateEnum value, which FinalizeStatistics uses in its error text, so the
  ''' entries must stay in enum order with one entry per state.
  ''' </summary>
  Public Shared ColumnStateEnumString() As String = {"Unavailable", _
                                                    "Values Available", _
                                                    "Single Pass Statistics Available", _
                                                    "Multi Pass Statistics Available", _
                                                    "Garbage Collected"}

  ''' <summary>
  ''' Usage order is meaningful too: QueryStringForExperimentCreationDisplay keeps UsageType &lt;=
  ''' Desired, which selects Unset, Ignored, Input and Desired. NumberOfUsages is a count that
  ''' bounds the loop in ComboColumnForUsageType, not a usage a column can have.
  ''' </summary>
  Public Enum ColumnUsageTypeEnum
    Unset = 0 'Usage not yet determined
    Ignored = 1 'Column is available, but is not being used in a project
    Input = 2 'Column is available only as user-supplied input
    Desired = 3 'Column is available only as user-supplied selected output/classification
    PreprocessingOutput = 4 'Column is available only as output from a preprocessing operation
    NeuralOutput = 5 'Column is only available as a neural model output
    LookupOnly_InputOrPreprocessingOutput = 6 'Column is available for input or as a lookup for preprocessing, but cannot be used as the output
    NumberOfUsages = 7
  End Enum

  ''' <summary>
  ''' Indexed by ColumnUsageTypeEnum value. UpdateScore uses the entry for a non-scoring usage as
  ''' the whole basis string, and ComboColumnForUsageType reads entries 0 through NumberOfUsages - 1
  ''' as UI labels.
  ''' </summary>
  Public Shared ColumnUsageTypeEnumString() As String = { _
                                                    "Unset", _
                                                    "Ignored", _
                                                    "Input", _
                                                    "Desired", _
                                                    "Preprocessing Output", _
                                                    "Neural Output", _
                                                    "Input Or Preprocessing", _
                                                    "Classification Output"}

  ''' <summary>
  ''' States a column can hold within an improvement chain, which is a group of variations sharing
  ''' one ImprovementChainColumnID. Each state selects a multiplier from
  ''' ImprovementChainStateEnumPenaltyValue, and UpdateScore applies that multiplier to the chain
  ''' score to get m_Score. NumberOfStates is only a count used by
  ''' ComboColumnForImprovementChainState.
  ''' </summary>
  Public Enum ImprovementChainStateEnum
    Unscored = 0
    InitialScore = 1
    BestVariation = 2
    AlternateVariation = 3
    DuplicateVariation = 4
    NumberOfStates = 5
  End Enum

  ''' <summary>
  ''' UI labels for ImprovementChainStateEnum, read in enum order by
  ''' ComboColumnForImprovementChainState; InitialScore is shown to the user as "Pending
  ''' Evaluation".
  ''' </summary>
  Public Shared ImprovementChainStateEnumColumnString() As String = {"Unscored", _
                                                                     "Pending Evaluation", _
                                                                     "Best Variation", _
                                                                     "Alternate Variation", _
                                                                     "Duplicate Variation"}
  Public Shared ImprovementChainStateEnumPenaltyString() As String = {"Unscored", _
                                                                      "Init", _
                                                                      "Best", _
                                                                      "Alt", _
                                                                      "Dup"}
  ''' <summary>
  ''' Multiplier per ImprovementChainStateEnum value: Unscored 0, InitialScore 0.9, BestVariation 1,
  ''' AlternateVariation 0.5 and DuplicateVariation 0.1. For example, a chain score of 60 becomes 54
  ''' while the column is at InitialScore, stays 60 as the best variation, becomes 30 as an
  ''' alternate and becomes 6 as a duplicate. The order must match the enum.
  ''' </summary>
  Public Shared ImprovementChainStateEnumPenaltyValue() As Double = {0, PENALTY_PROCESSINGDEPTH, 1, PENALTY_REPEATEDINPUTS, 0.1}

  Public Const MINIMUM_NORMALIZED_ERROR As Double = 0.001
  Public Const PENALTY_REPEATEDINPUTS As Double = 0.5
  Public Const PENALTY_PROCESSINGDEPTH As Double = 0.9
  ''' <summary>
  ''' UpdateScore and the partitioned branch of Score both stretch every score by this factor, so a
  ''' multiplier product of 0.6 is stored as 60. QueryPercentileValue also uses it as the 100
  ''' percent bound and returns the maximum for any percentile at or above it.
  ''' </summary>
  Public Const SCORE_RANGE_MULTIPLIER As Double = 100.0
  ''' <summary>
  ''' Used only by QueryStringForTopUnderusedInputForExperimentID, where UseScore = Score -
  ''' NeuralContributionCount * 2.
  ''' </summary>
  Public Const USESCORE_COUNT_MULTIPLIER As Integer = 2 'This is the number of times a column is compensated for since it was last included before it becomes eligible again (if it is negative)

  Public Const Object_ClassNameConst As String = "clsDPExperimentColumn"
  Public Const Object_ClassFriendlyNameConst As String = "Experiment Column"
  ''' <summary>
  ''' Storage_TableName returns this name, and the query builders use it for column qualification.
  ''' Their SQL also names ExperimentColumns literally, so renaming the table means changing both.
  ''' </summary>
  Public Const Storage_TableNameConst As String = "ExperimentColumns"

  Protected m_ColumnName As String
  Protected m_DisplayName As String
  Protected m_ExperimentID As Integer
  Protected m_UsageType As ColumnUsageTypeEnum
  Protected m_ValueType As clsDPProjectColumn.ValueTypeEnum
  Protected m_ProjectDataTableID As Integer
  Protected m_ProcessingListID As Integer
  ''' <summary>
  ''' The stored lifecycle state. Change it through SetState so that the record lock, the rescoring
  ''' from SinglePassStatisticsAvailable upward and the garbage-collection guard all apply.
  ''' </summary>
  Protected m_State As ColumnStateEnum
  Protected m_BaseTasksGenerated As Boolean
  Protected m_SourceTaskID As Integer 'This is the source Task ID - for output columns and output processing columns

  Protected m_SourceSubtaskNumber As Integer 'This is the source Subtask Number for output columns and output processing columns
  ''' <summary>
  ''' ScoreMultiplier_InputColumns reads this only when UsageType is Input. The queries also exclude
  ''' columns whose priority is Unused and exempt Mandatory ones from the minimum score.
  ''' </summary>
  Protected m_RawInputPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum 'If this column was previously considered as a raw input, what was the importance that was assigned to it?
  ''' <summary>
  ''' The final score: m_ImprovementChainScore multiplied by the current state's entry in
  ''' ImprovementChainStateEnumPenaltyValue. Score returns it directly in lockstep mode, and the
  ''' queries sort on it.
  ''' </summary>
  Protected m_Score As Double
  Protected m_ScoreBasisString As String 'This is used by ND only to detail the basis of the score, and show if it has been penalized for repeated inputs
  ''' <summary>
  ''' UpdateScore sets this False whenever either stored score changes; Clear resets it to True.
  ''' </summary>
  Protected m_ScorePropagated As Boolean 'If true, then the Parent Experiment's Column Score Propagation procedure has iterated since the last time it was updated
  Protected m_ProcessingDepth As Integer 'For BOC columns only - this is the depth of the processing for consideration for preprocessing

  ''' <summary>
  ''' Recounted from the database inside UpdateScore, only for Input and PreprocessingOutput columns
  ''' and only on a pass that gets past the no-change check.
  ''' </summary>
  Protected m_NeuralContributionCount As Integer 'This is the number of times this column has been used as an input to a neural model
  ''' <summary>
  ''' Set by UpdateScore_Input from the top model contribution in lockstep mode only; partitioned
  ''' lookups leave it unchanged. QueryStringForExperimentFullInputDisplay joins it to Models to
  ''' show that model's name.
  ''' </summary>
  Protected m_BestNeuralContributionModelID As Integer 'This is the ID of the best model for which this column is an input
  ''' <summary>
  ''' Cache written by ScoreMultiplier_Potential when desiredColumnID is 0. Only a value above 0 is
  ''' taken as the shortcut, so a cached 0 causes a fresh query on every call.
  ''' </summary>
  Protected m_OverallPotential As Double 'In ND ONLY, this is the uncapped overall potential for a column for any desired column
  Protected m_ImprovementChainState As ImprovementChainStateEnum 'In ND, allows an improvement chain among many variations of a column to be identified
  ''' <summary>
  ''' UpdateScore fills this with the column's own m_ID when it is still 0.
  ''' </summary>
  Protected m_ImprovementChainColumnID As Integer 'In ND, this is the ID of the original/root column in an improvement chain - if it is the root, then it points to itself
  ''' <summary>
  ''' The stretched score before the chain penalty. UpdateScore compares each newly computed score
  ''' against this value, not against m_Score, to decide whether anything changed.
  ''' </summary>
  Protected m_ImprovementChainScore As Double 'In ND, this is the Score of this column, independent of the improvement chain
  ''' <summary>
  ''' Taken from the database clock, and only when m_Score actually changes.
  ''' </summary>
  Protected m_LastScoreUpdateTime As Date

  '*** RAM Only ***
  Protected m_ProjectDataTable As clsDPProjectDataTable
  ''' <summary>
  ''' Lockstep cache that UpdateScore_Input or NeuralPotentialRatio fills on first use. Until Clear
  ''' resets it, later lockstep calls reuse the cached record instead of querying again.
  ''' </summary>
  Protected m_TopNeuralModelContribution As clsDPNeuralModelContribution 'This is the top contribution of any model to this input
  ''' <summary>
  ''' Lockstep cache for the best output contribution, filled by UpdateScore_Input under the same
  ''' reuse rule as the model contribution cache.
  ''' </summary>
  Protected m_TopNeuralOutputContribution As clsDPNeuralOutputContribution 'This is the top contribution of a neural output to this input
  Protected m_TopNeuralPotential As clsDPNeuralPotential 'This is posted only for computation
  ''' <summary>
  ''' Input column links. The task-output constructor builds them unsaved, or
  ''' Storage_LoadInputColumnList loads them on demand. ReleaseResources sets the list back to
  ''' Nothing.
  ''' </summary>
  Protected m_InputColumnList As List(Of clsDPInputColumn)
  ''' <summary>
  ''' A RAM-only flag with a plain getter and setter; Storage_Write_ClassSpecific does not write it.
  ''' </summary>
  Protected m_BaseTaskVariationsRequiredProcessing As Boolean
  ''' <summary>
  ''' One statistics object per data allocation set, indexed by DataAllocationSetEnum from Training
  ''' through SetAside. Every constructor sizes the array with upper bound 3, and Clear leaves it
  ''' untouched. Each slot stays Nothing until Storage_LoadStatistics fills it.
  ''' </summary>
  Protected m_Statistics() As clsDPExperimentColumnStatistics
  Protected m_Experiment As clsDPExperiment = Nothing
  ''' <summary>
  ''' Set by UpdateOutputStatisticsWithCurrentValueAndDesired and passed to each set's
  ''' FinalizeStatistics. It is not stored, so only this instance remembers it.
  ''' </summary>
  Protected m_NeedNeuralStatistics As Boolean 'Set if NEURAL mode statistics have been submitted to this column
  ''' <summary>
  ''' True only when Storage_LoadExperiment fetched the experiment itself. ReleaseResources releases
  ''' the experiment only in that case, so an experiment passed in through UpdateScore is dropped
  ''' but never released here.
  ''' </summary>
  Protected m_ExperimentLoadedLocally As Boolean
  ''' <summary>
  ''' The same ownership rule, applied to the project data table loaded by
  ''' Storage_LoadProjectDataTable.
  ''' </summary>
  Protected m_ProjectDataTableLoadedLocally As Boolean
  ''' <summary>
  ''' Loaded by Storage_LoadSourceTask; ReleaseResources releases it whenever it is set, whoever
  ''' loaded it.
  ''' </summary>
  Protected m_SourceTask As clsDPTask 'The task that created this column, if any

  '*** Query Definition Constants *** - Should match the property names

  Public Const s_ColumnName As String = "ColumnName"
  ''' <summary>
  ''' These constants are the database column names used by Storage_Reload_ClassSpecific,
  ''' Storage_Write_ClassSpecific, Storage_VerifyTable_ClassSpecific, the index list and every query
  ''' builder. Renaming one changes the schema the code expects.
  ''' </summary>
  Public Const s_DisplayName As String = "DisplayName"
  Public Const s_ExperimentID As String = "ExperimentID"
  Public Const s_UsageType As String = "UsageType"
  Public Const s_ValueType As String = "ValueType"
  Public Const s_ProjectDataTableID As String = "ProjectDataTableID"
  Public Const s_ProcessingListID As String = "ProcessingListID" 'This is the root element in a Compound Processing Queue tree for preprocessing
  Public Const s_State As String = "State"
  Public Const s_BaseTasksGenerated As String = "BaseTasksGenerated" 'Set if the Column has had Base Tasks generated for its value, score or negscore
  Public Const s_SourceTaskID As String = "SourceTaskID"
  Public Const s_SourceSubtaskNumber As String = "SourceSubtaskNumber"

  Public Const s_RawInputPriority As String = "RawInputPriority"
  Public Const s_Score As String = "Score"
  Public Const s_ScoreBasisString As String = "ScoreBasisString" 'This is used in ND mode, and details the basis of the score
  Public Const s_ScorePropagated As String = "ScorePropagated" 'If set, then the score has been propagated to all columns
  Public Const s_ProcessingDepth As String = "ProcessingDepth" 'This is the maximum PROCESSING_GROUP_SKIP_VALUE+1-times everything that post-processes this input has been processed
  Public Const s_NeuralContributionCount As String = "NeuralContributionCount" 'This is the cached number of Neural Models for which this Input was used
  Public Const s_BestNeuralContributionModelID As String = "BestNeuralContributionModelID" 'This is the ID of the best model for which this column is an input
  Public Const s_OverallPotential As String = "OverallPotential" 'In ND ONLY, this is the uncapped overall potential for a column for ANY desired column
  Public Const s_ImprovementChainState As String = "ImprovementChainState" 'This allows Improvement Chains to be identified
  Public Const s_ImprovementChainColumnID As String = "ImprovementChainColumnID" 'If this column is one variation of a column, it allows an Improvement Chain Column to be identified
  Public Const s_ImprovementChainScore As String = "ImprovementChainScore" 'In ND, this is the Score of this column, independent of the improvement chain
  Public Const s_LastScoreUpdateTime As String = "LastScoreUpdateTime"


#Region " Initialization "

  ''' <summary>
  ''' Creates an empty, unsaved column. The constructor only sizes the statistics array; every field
  ''' keeps its default.
  ''' </summary>
  Public Sub New()
    MyBase.New(False)
    ReDim m_Statistics(3)
  End Sub

  ''' <summary>
  ''' Builds a column from the current row of dataWrapper through Storage_Reload. The statistics
  ''' array is sized first so that later statistics calls have slots to fill.
  ''' </summary>
  Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
    MyBase.New(False)
    ReDim m_Statistics(3)
    Storage_Reload(dataWrapper)
  End Sub

  ''' <summary>
  ''' Creates and saves a column copied from a project column. A project usage of Desired maps to
  ''' Desired and Input maps to Input; every other usage becomes Ignored, which UpdateScore scores
  ''' as 0 with the usage label as its basis.
  ''' </summary>
  Public Sub New(ByVal experimentID As Integer, _
                 ByVal projectColumn As clsDPProjectColumn, _
                 ByVal initialState As ColumnStateEnum, _
                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New(False)
    ReDim m_Statistics(3)

    m_ExperimentID = experimentID
    m_ProjectDataTableID = projectColumn.ProjectDataTableID
    m_ColumnName = projectColumn.Name
    m_DisplayName = projectColumn.DisplayName
    m_ValueType = projectColumn.ValueType
    m_State = initialState
    Select Case projectColumn.Usage
      Case Is = clsDPProjectColumn.UsageTypeEnum.Desired
        m_UsageType = ColumnUsageTypeEnum.Desired
      Case Is = clsDPProjectColumn.UsageTypeEnum.Input
        m_UsageType = ColumnUsageTypeEnum.Input
      Case Else
        m_UsageType = ColumnUsageTypeEnum.Ignored
    End Select


    UpdateScore(connection) 'Must occur before the Add so the Update Time is set during the call
    Storage_Add(connection)

  End Sub

  ''' <summary>
  ''' Creates and saves a column produced by a task: isForNeuralTask selects NeuralOutput, otherwise
  ''' PreprocessingOutput. The steps run in a fixed order: score, add the row, then save the input
  ''' links. Storage_SaveInputColumnList writes Me.ID into each link and rejects links that already
  ''' carry an ID.
  ''' </summary>
  Public Sub New(ByVal experimentID As Integer, _
                   ByVal projectDataTableID As Integer, _
                   ByVal columnName As String, _
                   ByVal displayName As String, _
                   ByVal processingDepth As Integer, _
                   ByVal sourceTaskID As Integer, _
                   ByVal subtaskNumber As Integer, _
                   ByVal inputList As List(Of Long), _
                   ByVal isForNeuralTask As Boolean, _
                   ByVal improvementChainID As Integer, _
            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

    'This version if for preprocessing outputs, neural models and classification output columns only
    MyBase.New(False)
    ReDim m_Statistics(3)

    m_ExperimentID = experimentID
    m_ProjectDataTableID = projectDataTableID
    m_ColumnName = columnName
    m_DisplayName = displayName
    m_ProcessingDepth = processingDepth
    m_SourceTaskID = sourceTaskID
    m_SourceSubtaskNumber = subtaskNumber
    m_ValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues 'Default to numeric - PreprocessingOutput, Neural or Classification output (not yet implemented)
    m_ImprovementChainColumnID = improvementChainID

    ' List.Sort sorts in place, so the caller's inputList is left reordered as well.
    inputList.Sort 'Always sort input lists so comparisons always match regardless of the order
    m_InputColumnList = New List(Of clsDPInputColumn)
    Dim inputColumnID As Integer
    For Each inputColumnID In inputList
      ' The links are built here but written later by Storage_SaveInputColumnList, which adds only
      ' links whose ID and ExperimentColumnID are both still 0.
      m_InputColumnList.Add(New clsDPInputColumn(0, inputColumnID, True, connection))
    Next

    If isForNeuralTask = True Then
      m_UsageType = ColumnUsageTypeEnum.NeuralOutput
    Else
      m_UsageType = ColumnUsageTypeEnum.PreprocessingOutput
    End If

    UpdateScore(connection) 'Must occur before the Add so the Update Time is set during the call
    Storage_Add(connection)
    Storage_SaveInputColumnList(connection)

  End Sub

  ''' <summary>
  ''' Resets every stored and RAM-only field to its empty value. ScorePropagated resets to True, the
  ''' improvement chain to Unscored, and the value type to Unknown.
  ''' </summary>
  Public Overrides Function Clear() As Boolean

    Dim Success As Boolean = MyBase.Clear_Object

    m_ColumnName = ""
    m_DisplayName = ""
    m_ExperimentID = 0
    m_UsageType = ColumnUsageTypeEnum.Ignored
    m_ValueType = clsDPProjectColumn.ValueTypeEnum.Unknown
    m_ProjectDataTableID = 0
    m_ProcessingListID = 0
    m_State = ColumnStateEnum.Unavailable
    m_BaseTasksGenerated = False
    m_SourceTaskID = 0
    m_SourceSubtaskNumber = 0
    m_RawInputPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular
    m_Score = 0.0
    m_ScoreBasisString = ""
    m_ScorePropagated = True
    m_ProcessingDepth = 0
    m_ImprovementChainState = ImprovementChainStateEnum.Unscored
    m_ImprovementChainColumnID = 0
    m_ImprovementChainScore = 0.0
    m_LastScoreUpdateTime = #1/1/1900#
    m_BaseTaskVariationsRequiredProcessing = False
    m_ProjectDataTable = Nothing
    m_TopNeuralOutputContribution = Nothing
    m_TopNeuralModelContribution = Nothing
    m_TopNeuralPotential = Nothing
    m_InputColumnList = Nothing
    m_Experiment = Nothing
    m_NeedNeuralStatistics = False
    m_ExperimentLoadedLocally = False
    m_ProjectDataTableLoadedLocally = False
    m_OverallPotential = 0.0
    m_BestNeuralContributionModelID = 0
    m_SourceTask = Nothing

    'Statistics are not cleared - they persist with the column regardless of state

    Return Success

  End Function

  ''' <summary>
  ''' Releases the objects this column holds. Each field is set to Nothing before its
  ''' ReleaseResources call, so the column drops its reference even if that call fails. A failed
  ''' release or any exception makes the result False, and an exception leaves the remaining objects
  ''' unreleased.
  ''' </summary>
  Public Overrides Function ReleaseResources() As Boolean

    Dim Success As Boolean = MyBase.ReleaseResources

    Try

      If Not (m_Experiment Is Nothing) Then
        Dim Experiment As clsDPExperiment = m_Experiment
        m_Experiment = Nothing
        ' Only an experiment this column loaded itself is released; one supplied by the caller
        ' through UpdateScore is simply dropped.
        If m_ExperimentLoadedLocally = True Then
          If Experiment.ReleaseResources = False Then
            Success = False
          End If
          m_ExperimentLoadedLocally = False
        End If
      End If

      If Not (m_ProjectDataTable Is Nothing) Then
        Dim ProjectDataTable As clsDPProjectDataTable = m_ProjectDataTable
        m_ProjectDataTable = Nothing
        If m_ProjectDataTableLoadedLocally = True Then
          If ProjectDataTable.ReleaseResources = False Then
            Success = False
          End If
          m_ProjectDataTableLoadedLocally = False
        End If
      End If

      ' Input links are always released and the list dropped; Storage_LoadInputColumnList reloads
      ' them on the next access.
      If Not (m_InputColumnList Is Nothing) Then
        Dim InputColumn As clsDPInputColumn
        For Each InputColumn In m_InputColumnList
          If InputColumn.ReleaseResources = False Then
            Success = False
          End If
        Next
        m_InputColumnList = Nothing
      End If

      Dim StatisticSetIndex As DataAllocationSetEnum
      ' Each statistics slot is released and set to Nothing, so the next statistics call reloads
      ' it from the database.
      For StatisticSetIndex = DataAllocationSetEnum.Training To DataAllocationSetEnum.SetAside
        If Not (m_Statistics(StatisticSetIndex) Is Nothing) Then
          If m_Statistics(StatisticSetIndex).ReleaseResources = False Then
            Success = False
          End If
          m_Statistics(StatisticSetIndex) = Nothing
        End If
      Next

      If Not (m_SourceTask Is Nothing) Then
        ' The result of the source task's release is ignored and does not affect Success.
        m_SourceTask.ReleaseResources()
        m_SourceTask = Nothing
      End If

    Catch Excep As Exception
      Success = False
    End Try

    Return Success

  End Function

#End Region

#Region " Properties "

  Public Overrides ReadOnly Property Object_ClassID() As ObjectClassIDEnum
    Get
      Return ObjectClassIDEnum.ExperimentColumn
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

  ''' <summary>
  ''' Uses only the display name. useShortName and includeParents don't change the result;
  ''' includeTypeForEmail adds the prefix "Experiment Column: ".
  ''' </summary>
  Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
    Get
      Dim Name As String = m_DisplayName

      If includeTypeForEmail = True Then
        Name = "Experiment Column: " & Name
      End If

      Return Name

    End Get
  End Property

  Public Overrides ReadOnly Property ReportString() As String
    Get
      Return m_DisplayName
    End Get
  End Property


  Public ReadOnly Property BaseTasksGenerated() As Boolean
    Get
      Return m_BaseTasksGenerated
    End Get
  End Property

  ''' <summary>
  ''' The record is reloaded under the lock, and the new value is compared against the fresh copy;
  ''' it is written through HandleChange only if it differs. Passing the current value returns True
  ''' with no write, and a failed lock returns False. SetProcessingListID and SetScorePropagated
  ''' have the same shape.
  ''' </summary>
  Public Function SetBaseTasksGenerated(ByVal value As Boolean, _
                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    If Storage_RequestRecordLockAndRefresh(connection, True) Then

      Try

        If value <> m_BaseTasksGenerated Then
          m_BaseTasksGenerated = value
          Success = HandleChange(connection)
        End If

      Catch Excep As Exception
        Success = False
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try

    Else
      Success = False
    End If

    Return Success

  End Function

  Public Property BaseTaskVariationsRequiredProcessing() As Boolean
    Get
      Return m_BaseTaskVariationsRequiredProcessing
    End Get
    Set(ByVal value As Boolean)
      m_BaseTaskVariationsRequiredProcessing = value
    End Set
  End Property

  Public ReadOnly Property BestNeuralContributionModelID() As Integer
    Get
      Return m_BestNeuralContributionModelID
    End Get
  End Property

  Public ReadOnly Property ColumnName() As String
    Get
      Return m_ColumnName
    End Get
  End Property

  ''' <summary>
  ''' Delegates to the experiment; returns 0 when the experiment cannot be loaded, including when
  ''' m_ExperimentID is 0.
  ''' </summary>
  Public ReadOnly Property DesiredColumnIDForPartialModelIndex(ByVal partialModelIndex As Integer, _
                                                Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get

      If Storage_LoadExperiment(connection:=connection) Then
        Return m_Experiment.DesiredColumnIDForPartialModelIndex(partialModelIndex, connection)
      Else
        Return 0
      End If

    End Get
  End Property

  Public ReadOnly Property DisplayName() As String
    Get
      Return m_DisplayName
    End Get
  End Property

  ''' <summary>
  ''' Returns 0 when the experiment cannot be loaded; UpdateScore_Input treats any ratio that is not
  ''' above 0 as "no adjustment".
  ''' </summary>
  Public ReadOnly Property ExperimentNeuralPotentialRatio(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      Dim Ratio As Double = 0.0

      If Storage_LoadExperiment(connection:=connection) Then
        Ratio = m_Experiment.NeuralPotentialRatio
      End If

      Return Ratio

    End Get
  End Property


  ''' <summary>
  ''' True when the neural output contribution query for this column and outputID returns at least
  ''' one row.
  ''' </summary>
  Public ReadOnly Property HasNeuralOutputContributionForOutputID(ByVal outputID As Integer, _
                                                Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      Return modDPGlobals.g_DBAccess.QueryHasData(clsDPNeuralOutputContribution.QueryStringForInputID(m_ID, outputID), connection, False, True)
    End Get
  End Property

  ''' <summary>
  ''' The same existence check, for a neural potential against desiredColumnID.
  ''' </summary>
  Public ReadOnly Property HasNeuralPotentialForDesiredID(ByVal desiredColumnID As Integer, _
                                                 Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      Return modDPGlobals.g_DBAccess.QueryHasData(clsDPNeuralPotential.QueryStringForInputID(m_ID, desiredColumnID), connection, False, True)
    End Get
  End Property

  ''' <summary>
  ''' With setToSelfIfUnset, an unset chain ID is filled with this column's own ID in memory only;
  ''' nothing is written unless a later HandleChange runs. UpdateScore applies the same default and
  ''' does write it.
  ''' </summary>
  Public ReadOnly Property ImprovementChainColumnID(Optional ByVal setToSelfIfUnset As Boolean = False) As Integer
    Get

      If m_ImprovementChainColumnID = 0 Then
        If setToSelfIfUnset = True Then
          m_ImprovementChainColumnID = m_ID
        End If
      End If

      Return m_ImprovementChainColumnID
    End Get
  End Property

  Public ReadOnly Property ImprovementChainScore() As Double
    Get
      Return m_ImprovementChainScore
    End Get
  End Property

  Public ReadOnly Property ImprovementChainState() As ImprovementChainStateEnum
    Get
      Return m_ImprovementChainState
    End Get
  End Property

  ''' <summary>
  ''' Changing the chain state forces a full UpdateScore: updatedImprovementChainState skips the
  ''' no-change exit, so the new penalty reaches m_Score. HandleChange is deferred inside
  ''' UpdateScore, so the new state and score go out in the single HandleChange that follows.
  ''' </summary>
  Public Function SetImprovementChainState(ByVal value As ImprovementChainStateEnum, _
                                           Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

    Dim Success As Boolean = True

    If Storage_RequestRecordLockAndRefresh(connection, True) Then

      Try

        If value <> m_ImprovementChainState Then
          m_ImprovementChainState = value
          If Not UpdateScore(connection, True, True) Then
            Success = False
          End If
          If Not HandleChange(connection) Then
            Success = False
          End If
        End If

      Catch Excep As Exception
        Success = False
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try

    Else
      Success = False
    End If

    Return Success

  End Function

  ''' <summary>
  ''' Taken from the source task; 0 when the column has no source task or the task cannot be loaded.
  ''' </summary>
  Public ReadOnly Property ImprovementDeclineCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get

      Dim Count As Integer = 0

      If Storage_LoadSourceTask(connection) Then
        Count = m_SourceTask.ImprovementDeclineCount
      End If

      Return Count

    End Get
  End Property

  ''' <summary>
  ''' Loads the links on first access, without a connection, and returns Nothing if loading failed.
  ''' The returned list is the cached instance, so changes to it change this object's list.
  ''' </summary>
  Public ReadOnly Property InputColumnList() As List(Of clsDPInputColumn)
    Get
      If Storage_LoadInputColumnList() Then
        Return m_InputColumnList
      Else
        Return Nothing
      End If
    End Get

  End Property

  ''' <summary>
  ''' True only for ValuesAvailable and the two statistics states.
  ''' </summary>
  Public ReadOnly Property IsAvailable() As Boolean
    Get
      Return (m_State <> ColumnStateEnum.GarbageCollected And m_State <> ColumnStateEnum.Unavailable)
    End Get
  End Property

  Public ReadOnly Property IsBooleanData() As Boolean
    Get
      Return (m_ValueType = clsDPProjectColumn.ValueTypeEnum.BooleanValues)
    End Get
  End Property

  Public ReadOnly Property IsDateData() As Boolean
    Get
      Return (m_ValueType = clsDPProjectColumn.ValueTypeEnum.DateValues)
    End Get
  End Property

  ''' <summary>
  ''' Integer and double columns count as numeric; boolean, date and string columns do not.
  ''' </summary>
  Public ReadOnly Property IsNumericData() As Boolean
    Get
      Return (m_ValueType = clsDPProjectColumn.ValueTypeEnum.DoubleValues Or _
              m_ValueType = clsDPProjectColumn.ValueTypeEnum.IntegerValues)

    End Get
  End Property

  ''' <summary>
  ''' Decides whether a processing step that declares inputType can take this column. An
  ''' IntegerValues column passes IntegerValues by direct match and AllowAnyNumericValues through
  ''' IsNumericData. A DateValues column fails AllowAnyNumericValues but passes
  ''' AllowAnyNumericRepresentations, which rejects only StringValues.
  ''' </summary>
  Public ReadOnly Property IsSupportedByProcessingInputType(ByVal inputType As clsDPProjectColumn.ValueTypeEnum) As Boolean
    Get

      Dim Supported As Boolean

      'Direct match means it is supported
      If m_ValueType = inputType Then
        Supported = True
      ElseIf inputType = clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericValues AndAlso _
             IsNumericData = True Then
        Supported = True
      ElseIf inputType = clsDPProjectColumn.ValueTypeEnum.AllowAnyNumericRepresentations AndAlso _
             m_ValueType <> clsDPProjectColumn.ValueTypeEnum.StringValues Then
        Supported = True
      Else 'No match on Input Type
        Supported = False
      End If

      Return Supported

    End Get
  End Property

  Public ReadOnly Property IsStringData() As Boolean
    Get
      Return (m_ValueType = clsDPProjectColumn.ValueTypeEnum.StringValues)
    End Get
  End Property

  Public ReadOnly Property LastScoreUpdateTime() As Date
    Get
      Return m_LastScoreUpdateTime
    End Get
  End Property

  Public ReadOnly Property NeuralContributionCount() As Integer
    Get
      Return m_NeuralContributionCount
    End Get
  End Property

  ''' <summary>
  ''' The ratio of the best model contribution's input multiplier to the column's overall potential
  ''' multiplier, e.g. 0.8 / 0.4 = 2.0. It stays 0 when there is no contribution, when the
  ''' contribution's multiplier is 0, or when the potential is 0, so the code never divides by zero.
  ''' </summary>
  Public ReadOnly Property NeuralPotentialRatio(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    'Compute the ratio between the best input multiplier and the best potential multiplier
    'This is only used if a higher-level parent object (such as an experiment) determines that there are inputs with potential higher
    'than the neural models can express. In this case, the potentials for models in states less or equal to 'trained' exist
    Get

      Dim PotentialMultiplier As Double
      Dim InputMultiplier As Double = 0.0
      Dim Ratio As Double = 0.0
      Dim DebugString As String = ""

      If m_TopNeuralModelContribution Is Nothing Then
        ' Fills the lockstep cache shared with UpdateScore_Input, looking up partial index 0.
        m_TopNeuralModelContribution = modDPDatabase.Database_BestNeuralModelContributionlForInput(m_ID, 0, connection)
      End If

      If Not (m_TopNeuralModelContribution Is Nothing) Then
        InputMultiplier = m_TopNeuralModelContribution.InputScoreMultiplier(DebugString)
      End If

      If InputMultiplier > 0 Then
        ' desiredColumnID is left at 0 here, so this call may take the cached overall-potential
        ' shortcut or write m_OverallPotential.
        PotentialMultiplier = ScoreMultiplier_Potential(connection:=connection)
        If PotentialMultiplier > 0 Then
          Ratio = InputMultiplier / PotentialMultiplier
        End If
      End If

      Return Ratio

    End Get
  End Property

  Public ReadOnly Property ProjectDataTableID() As Long
    Get
      Return m_ProjectDataTableID
    End Get
  End Property

  Public ReadOnly Property ProcessingDepth() As Integer
    Get
      Return m_ProcessingDepth
    End Get
  End Property

  Public ReadOnly Property ProcessingListID() As Integer
    Get
      Return m_ProcessingListID
    End Get
  End Property

  Public Function SetProcessingListID(ByVal id As Integer, _
                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    If Storage_RequestRecordLockAndRefresh(connection, True) Then

      Try

        If id <> m_ProcessingListID Then
          m_ProcessingListID = id
          Success = HandleChange(connection)
        End If

      Catch Excep As Exception
        Success = False
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try

    Else
      Success = False
    End If

    Return Success

  End Function

  ''' <summary>
  ''' Returns 0 when the experiment cannot be loaded.
  ''' </summary>
  Public ReadOnly Property ProjectID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get

      If Storage_LoadExperiment(connection:=connection) Then
        Return m_Experiment.ProjectID
      Else
        Return 0
      End If

    End Get
  End Property

  ''' <summary>
  ''' Falls back to FunctionApproximation when the experiment cannot be loaded;
  ''' ScoreMultiplier_Neural passes the result on to the statistics object.
  ''' </summary>
  Public ReadOnly Property ProjectType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject.ProjectTypeEnum
    Get

      If Storage_LoadExperiment(connection:=connection) Then
        Return m_Experiment.ProjectType
      Else
        Return clsDPProject.ProjectTypeEnum.FunctionApproximation
      End If

    End Get
  End Property

  Public ReadOnly Property RawInputPriority() As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
    Get
      Return m_RawInputPriority
    End Get
  End Property

  Public Function Score(Optional ByRef basisString As String = "", _
                        Optional ByVal modelPartialIndex As Integer = 0, _
                        Optional ByVal desiredColumnID As Integer = 0, _
                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

    If modelPartialIndex = 0 Then 'Lockstep mode
      Score = m_Score
      basisString = m_ScoreBasisString
    Else 'Partitioned mode - we need the score for a specific output partition
      UpdateScore_Input(Score, basisString, modelPartialIndex, desiredColumnID, connection)
      ' Unlike UpdateScore, this path does not promote Unscored, so an unscored column gets a
      ' partitioned score of 0 from the zero penalty.
      Score *= SCORE_RANGE_MULTIPLIER * ImprovementChainStateEnumPenaltyValue(m_ImprovementChainState)
      basisString = "#" & CStr(modelPartialIndex) & ":" & basisString & _
                    "@" & ImprovementChainStateEnumPenaltyString(m_ImprovementChainState) & "(" & _
                    ImprovementChainStateEnumPenaltyValue(m_ImprovementChainState) & ")"
      Exit Function
    End If

  End Function

  Public ReadOnly Property ScorePropagated() As Boolean
    Get
      Return m_ScorePropagated
    End Get
  End Property

  Public Function SetScorePropagated(ByVal value As Boolean, _
                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    If Storage_RequestRecordLockAndRefresh(connection, True) Then

      Try

        If value <> m_ScorePropagated Then
          m_ScorePropagated = value
          Success = HandleChange(connection)
        End If

      Catch Excep As Exception
        Success = False
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try

    Else
      Success = False
    End If

    Return Success

  End Function

  Public ReadOnly Property ScoreBasisString() As String
    Get
      Return m_ScoreBasisString
    End Get
  End Property

  Public ReadOnly Property SourceTaskID() As Integer
    Get
      Return m_SourceTaskID
    End Get
  End Property

  Public ReadOnly Property State() As ColumnStateEnum
    Get
      Return m_State
    End Get
  End Property

  ''' <summary>
  ''' Moves the column to a new state under the record lock. Once a column is GarbageCollected its
  ''' state is frozen: the call changes nothing and returns True with
  ''' suppressGarbageCollectionError, False otherwise. A move to SinglePassStatisticsAvailable or
  ''' above runs UpdateScore with HandleChange deferred, so the following HandleChange writes state
  ''' and score together.
  ''' </summary>
  Public Function SetState(ByVal value As ColumnStateEnum, _
                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                    Optional ByVal suppressGarbageCollectionError As Boolean = False) As Boolean

    Dim Success As Boolean = True

    If Storage_RequestRecordLockAndRefresh(connection, True) Then

      Try

        If m_State = ColumnStateEnum.GarbageCollected Then
          If suppressGarbageCollectionError = True Then
            ' Exit Try still runs the Finally block, so the record lock is released on both early
            ' exits.
            Exit Try
          Else
            Success = False
            Exit Try
          End If
        End If

        If value <> m_State Then
          m_State = value
          If m_State >= ColumnStateEnum.SinglePassStatisticsAvailable Then 'At this state, values must be available
            If Not UpdateScore(connection, False, True) Then
              Success = False
            End If
          End If
          If Not HandleChange(connection) Then
            Success = False
          End If
        End If

      Catch Excep As Exception
        Success = False
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try

    Else
      Success = False
    End If

    Return Success

  End Function

  Public ReadOnly Property SourceSubtaskNumber() As Integer
    Get
      Return m_SourceSubtaskNumber
    End Get
  End Property

  ''' <summary>
  ''' Returns an empty string when the project data table cannot be loaded; QueryPercentileValue
  ''' builds its SQL from this name.
  ''' </summary>
  Public ReadOnly Property TableName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get

      If Storage_LoadProjectDataTable(connection) Then
        Return m_ProjectDataTable.TableName
      Else
        Return ""
      End If

    End Get
  End Property

  Public ReadOnly Property UsageType() As ColumnUsageTypeEnum
    Get
      Return m_UsageType
    End Get
  End Property

  Public ReadOnly Property ValueType() As clsDPProjectColumn.ValueTypeEnum
    Get
      Return m_ValueType
    End Get
  End Property

#End Region

#Region " Lookup and Feedback "

  ''' <summary>
  ''' Records how much this column contributed to a model: an existing contribution for the
  ''' column/model pair is updated, otherwise a new one is created. IsAdd is handed to UpdateValues,
  ''' and a True value after the branch triggers a rescore. That always happens for a new record,
  ''' and for an existing one only if UpdateValues sets the flag.
  ''' </summary>
  Public Function AddNeuralModelContribution(ByVal modelID As Integer, _
                                             ByVal modelPartialIndex As Integer, _
                                             ByVal modelScore As Double, _
                                             ByVal percentSensitivity As Double, _
                                             ByVal relativeSensitivity As Double, _
                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True
    Dim FailMessage As String = ""
    Dim IsAdd As Boolean = False

    Dim Contribution As clsDPNeuralModelContribution = modDPDatabase.Database_NeuralModelContributionForInputModelPair(m_ID, modelID, connection)
    If Not Contribution Is Nothing Then 'Found - udpate
      If Not Contribution.UpdateValues(modelScore, percentSensitivity, relativeSensitivity, IsAdd, connection) Then
        Success = False
        FailMessage = "UpdateValues failed."
      End If
    Else 'Not found - add
      Contribution = New clsDPNeuralModelContribution(ID, modelID, modelPartialIndex, modelScore, percentSensitivity, relativeSensitivity, connection)
      IsAdd = True
    End If

    If IsAdd = True Then
      ' updateNeuralContriubutionCount forces UpdateScore past its no-change exit, so
      ' m_NeuralContributionCount is recounted even when the score does not move.
      If Not UpdateScore(connection, , , , True) Then 'Bump the update count if this is an add
        Success = False
        FailMessage = "UpdateScore failed."
      End If
    End If

    GenerateFailMessage(Success, [MethodBase].GetCurrentMethod, FailMessage)

    Return Success

  End Function

  ''' <summary>
  ''' The same find-or-create flow, for a contribution to a neural output column. The rescore after
  ''' an add does not force a recount, and this method raises no fail message.
  ''' </summary>
  Public Function AddNeuralOutputContribution(ByVal outputColumnID As Integer, _
                                             ByVal outputScore As Double, _
                                             ByVal percentSensitivity As Double, _
                                             ByVal relativeSensitivity As Double, _
                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True
    Dim IsAdd As Boolean = False

    Dim Contribution As clsDPNeuralOutputContribution = modDPDatabase.Database_NeuralOutputContributionForInputOutputPair(m_ID, outputColumnID, connection)
    If Not Contribution Is Nothing Then 'Found - udpate
      If Not Contribution.UpdateValues(outputScore, percentSensitivity, relativeSensitivity, IsAdd, connection) Then
        Success = False
      End If
    Else 'Not found - add
      Contribution = New clsDPNeuralOutputContribution(ID, outputColumnID, outputScore, percentSensitivity, relativeSensitivity, connection)
      IsAdd = True
    End If

    If IsAdd = True Then
      If Not UpdateScore(connection) Then 'Bump the update count if this is an add
        Success = False
      End If
    End If

    Return Success

  End Function

  Public Function AddNeuralPotential(ByVal desiredColumnID As Integer, _
                                     ByVal correlation As Double, _
                                     ByVal highLowDetection As Double, _
                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    'Stores potential for this particular column for this desired output column.
    'Potential is a measure of how useful this input column can be for this output, and is used as a multiplier for processing
    '..in concert with Score, so it should be normalised to a value range of between 0 and 1.

    'An added benefit is that Score and Potential become correlated to the same scoring entity. This is important, since a processing team
    '..that is working on this input column should be credited and rewarded based on how much their output column can help the models improve
    '..in their predictions - and this, in turn, is based on how correlated the output is to the desired output.

    'The current methodology is that Potential is a combination of Correlation and High-Low detection capability (in that order).
    '..Where a model has already been created for an input/desired pair and has been scored using multiple normalizations, it provides
    '..the most useful normalization for the pair. The result of scoring the neural model is the correlation between model output and
    '..desired output, and the result of performing high-low detection
    '..Normalized correlation is given by NC = (C+1.0)*0.5
    '..Potential is the higher of NC and high-low detection.

    Dim Success As Boolean = True
    Dim FailMessage As String = ""
    Dim IsAdd As Boolean = False

    ' NaN and infinite inputs are stored as zeros, so they cannot carry through into the
    ' multipliers and averages built from potentials.
    If Double.IsNaN(correlation) = True Then correlation = 0
    If Double.IsInfinity(correlation) = True Then correlation = 0
    If Double.IsNaN(highLowDetection) = True Then highLowDetection = 0
    If Double.IsInfinity(highLowDetection) = True Then highLowDetection = 0

    ' The lookup fetches the best existing potential for the pair, so repeated calls update that
    ' record instead of adding another.
    Dim Potential As clsDPNeuralPotential = modDPDatabase.Database_BestNeuralPotentialForInput(m_ID, desiredColumnID, connection)
    If Not Potential Is Nothing Then 'Found - udpate
      If Not Potential.UpdateValues(correlation, highLowDetection, IsAdd, connection) Then
        Success = False
        FailMessage = "UpdateValues failed."
      End If
    Else 'Not found - add
      Potential = New clsDPNeuralPotential(ID, desiredColumnID, correlation, highLowDetection, connection)
      IsAdd = True
    End If

    If IsAdd = True Then
      ' A new potential changes what ScoreMultiplier_Potential finds, so the column is rescored.
      ' An update to an existing record rescores only if UpdateValues sets IsAdd.
      If Not UpdateScore(connection) Then 'Bump the update count if this is an add
        Success = False
        FailMessage = "UpdateScore failed."
      End If
    End If

    GenerateFailMessage(Success, [MethodBase].GetCurrentMethod, FailMessage)

    Return Success

  End Function

#End Region

  ''' <summary>
  ''' Closes out statistics gathering for every allocated set; once the column has reached
  ''' MultiPassStatisticsAvailable it does nothing and returns True. For the Training set, if
  ''' percentiles are not yet stored, it first queries and stores the 0th, 10th and so on up to the
  ''' 100th percentile (11 values). Each set's own FinalizeStatistics then runs with the neural
  ''' flag. errorMessage ends up holding the last failure seen.
  ''' </summary>
  Public Function FinalizeStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                        Optional ByRef errorMessage As String = "", _
                        Optional ByVal dataAllocation As clsDPDataAllocation = Nothing) As Boolean

    Dim Success As Boolean = True
    Dim Value As Double
    Dim Index As Integer
    Dim ValueSuccess As Boolean
    Dim SetIndex As DataAllocationSetEnum

    errorMessage = ""

    If m_State < ColumnStateEnum.MultiPassStatisticsAvailable Then

      Try

        For SetIndex = DataAllocationSetEnum.Training To DataAllocationSetEnum.SetAside

          If Not (m_Statistics(SetIndex) Is Nothing) Then 'There is a statistics set here

            'Check if we need to check for percentiles
            If Success = True AndAlso SetIndex = DataAllocationSetEnum.Training AndAlso _
                Not m_Statistics(SetIndex).HavePercentiles(True, connection) Then

              ' QueryPercentileValue answers Index 0 with the minimum and Index 100 with the
              ' maximum; the other nine indices use the TOP PERCENT query. The first failure stops
              ' this loop, but the set's FinalizeStatistics still runs afterwards.
              For Index = 0 To 100 Step 10

                ValueSuccess = True
                Value = QueryPercentileValue(Index, dataAllocation, SetIndex, connection, ValueSuccess, errorMessage)
                If ValueSuccess = True Then
                  If Not m_Statistics(SetIndex).SetPercentile(Index, Value, connection) Then
                    Success = False
                    errorMessage = "Failed to set the " & Index & "th percentile."
                    Exit For
                  Else
                    If Index = 50 Then
                      ' The 50th percentile also serves as the median.
                      m_Statistics(SetIndex).Median = Value
                    End If
                  End If
                Else
                  Success = False
                  errorMessage = "Failed to get the " & Index & "th percentile."
                  Exit For
                End If

              Next

              If Success = False Then
                errorMessage = "QueryPercentileValue failed: " & errorMessage
              End If


            End If

            ' Runs for every allocated set even after percentile work has failed. A later success
            ' cannot clear Success, but a later failure replaces errorMessage.
            If Not m_Statistics(SetIndex).FinalizeStatistics(connection, m_NeedNeuralStatistics) Then
              Success = False
              errorMessage = "Statistics FinalizeStatistics failed for " & DataAllocationSetEnumString(SetIndex) & " set."
            End If
          ElseIf m_State > ColumnStateEnum.Unavailable AndAlso _
             m_State <> ColumnStateEnum.GarbageCollected Then

            Success = False
            errorMessage = "Statistics not allocated for " & DataAllocationSetEnumString(SetIndex) & " set while in " & ColumnStateEnumString(m_State) & " state."

          End If
        Next

      Catch Excep As Exception
        Success = False
        errorMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod)
      End Try

      GenerateFailMessage(Success, [MethodBase].GetCurrentMethod, errorMessage)

    End If

    Return Success

  End Function


  ''' <summary>
  ''' Loads the statistics for every set, creating any missing record because createOnNotFound
  ''' defaults to True, then passes the current state to each set's InitializeStatistics.
  ''' </summary>
  Public Function InitializeStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                       Optional ByRef errorMessage As String = "") As Boolean

    Dim Success As Boolean = True

    errorMessage = ""

    Try

      If Storage_LoadStatistics(connection:=connection) Then
        Dim Index As DataAllocationSetEnum
        For Index = DataAllocationSetEnum.Training To DataAllocationSetEnum.SetAside
          If Not (m_Statistics(Index) Is Nothing) Then
            If m_Statistics(Index).InitializeStatistics(m_State) = False Then
              Success = False
            End If
          End If
        Next

      Else
        Success = False
        errorMessage = "LoadStatistics failed."
      End If

    Catch Excep As Exception
      Success = False
      errorMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod)
    End Try

    GenerateFailMessage(Success, [MethodBase].GetCurrentMethod, errorMessage)

    Return Success

  End Function

  ''' <summary>
  ''' Feeds one row pair into the covariance between this column and otherColumnID for one set. The
  ''' caller supplies the other column's mean, so it has to be known before this pass. A failed load
  ''' and an empty slot both report "LoadStatistics failed.".
  ''' </summary>
  Public Function UpdateCovarianceWithCurrentValues(ByVal value As Double, _
                                   ByVal valueIsNull As Boolean, _
                                   ByVal otherColumnID As Integer, _
                                   ByVal otherValue As Double, _
                                   ByVal otherValueIsNull As Boolean, _
                                    ByVal otherMean As Double, _
                                    ByVal dataAllocationSet As DataAllocationSetEnum, _
                          Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True
    Dim FailMessage As String = ""

    If Storage_LoadStatistics(connection:=connection) AndAlso _
       Not (m_Statistics(dataAllocationSet) Is Nothing) Then

      If m_Statistics(dataAllocationSet).UpdateCovarianceWithCurrentValues(value, valueIsNull, otherColumnID, otherValue, otherValueIsNull, otherMean) = False Then
        Success = False
        FailMessage = "Statistics call failed."
      End If
    Else
      Success = False
      FailMessage = "LoadStatistics failed."
    End If

    GenerateFailMessage(Success, "ExperimentColumn.UpdateCovarianceWithCurrentValues", FailMessage)

    Return Success

  End Function

  ''' <summary>
  ''' Passes neural figures for the desired column to one set's statistics; it fails when the set
  ''' cannot be loaded or its slot is empty.
  ''' </summary>
  Public Function UpdateNeuralDesiredStatistics(ByVal stdev As Double, _
                                                ByVal minValue As Double, _
                                                ByVal maxValue As Double, _
                                                ByVal dataAllocationSet As DataAllocationSetEnum, _
                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    If Storage_LoadStatistics(connection:=connection) AndAlso _
       Not (m_Statistics(dataAllocationSet) Is Nothing) Then

      Success = m_Statistics(dataAllocationSet).UpdateNeuralDesiredStatistics(stdev, minValue, maxValue, connection)

    Else
      Success = False
    End If

    General_GenerateFailMessage(Success, [MethodBase].GetCurrentMethod)

    Return Success

  End Function

  ''' <summary>
  ''' Marks the column as needing neural statistics before delegating, so that FinalizeStatistics
  ''' later passes True to each set. The flag is RAM-only and stays set until Clear.
  ''' </summary>
  Public Function UpdateOutputStatisticsWithCurrentValueAndDesired(ByVal value As Double, _
                                                                   ByVal desiredValue As Double, _
                                                                   ByVal dataAllocationSet As DataAllocationSetEnum, _
                                                                   ByVal rowID As Integer, _
                                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    If Storage_LoadStatistics(connection:=connection) AndAlso _
       Not (m_Statistics(dataAllocationSet) Is Nothing) Then

      m_NeedNeuralStatistics = True
      Success = m_Statistics(dataAllocationSet).UpdateOutputStatisticsWithCurrentValueAndDesired(value, desiredValue, rowID)
    Else
      Success = False
    End If

    Return Success

  End Function

  ''' <summary>
  ''' Adds one value to one set while the column is below MultiPassStatisticsAvailable; after that
  ''' the call does nothing and returns True, so passes over the data leave finished statistics
  ''' unchanged. The current state is passed to the set along with the value.
  ''' </summary>
  Public Function UpdateStatisticsWithCurrentValue(ByVal value As Double, _
                                                   ByVal valueIsNull As Boolean, _
                                                   ByVal dataAllocationSet As DataAllocationSetEnum, _
                                          Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True
    Dim FailMessage As String = ""

    If m_State < ColumnStateEnum.MultiPassStatisticsAvailable Then 'Always update if we are not trained yet
      If Storage_LoadStatistics(connection:=connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then

        If m_Statistics(dataAllocationSet).UpdateStatisticsWithCurrentValue(value, valueIsNull, m_State) = False Then
          Success = False
          FailMessage = "Statistics call failed."
        End If
      Else
        Success = False
        FailMessage = "LoadStatistics failed."
      End If

      GenerateFailMessage(Success, "ExperimentColumn.UpdateStatisticsWithCurrentValue", FailMessage)

    End If

    Return Success

  End Function

  ''' <summary>
  ''' Looks up the project column with the same table ID and name; returns an empty string when none
  ''' is found.
  ''' </summary>
  Public ReadOnly Property UnaryEncodingSourceValue(Optional ByVal returnTrueOnly As Boolean = True, _
                                           Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get

      Dim ProjectColumn As clsDPProjectColumn = modDPDatabase.Database_ProjectColumnForProjectDataTableIDAndColumnName(m_ProjectDataTableID, m_ColumnName, connection)

      If Not ProjectColumn Is Nothing Then
        Return ProjectColumn.UnaryEncodingSourceValue(returnTrueOnly)
      Else
        Return ""
      End If

    End Get
  End Property


#Region " Statistics "

  ''' <summary>
  ''' Every Statistics_ member loads with createOnNotFound False, so reading never creates records.
  ''' When a set is unavailable they return fixed fallback values: -1 for counts, cross correlation,
  ''' standard deviation, ROC area and the error measures; 0 for mean, median, minimum, maximum and
  ''' neural correlation; False for the zero and negative flags; and Double.MaxValue for a
  ''' percentile.
  ''' </summary>
  Public ReadOnly Property Statistics_CrossCorrelation(ByVal otherColumnID As Integer, _
                                      Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                      Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                      Optional ByVal valueOnNotAvailable As Double = 0.0) As Double
    'Inspect if the current column/other column pair is cached. If so, grab it from here. If not, then compute it from scratch.
    'The sort order for column IDs is respected.
    Get

      ' valueOnNotAvailable goes to the set's own lookup; the -1 below applies only when the set
      ' itself cannot be loaded.
      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).CrossCorrelation(otherColumnID, connection, valueOnNotAvailable)
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_CountOfUnsetValues(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                        Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).CountOfUnsetValues
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_CountOfValues(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                   Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).CountOfValues
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_HaveNegatives(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                   Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).HaveNegatives
      Else
        Return False
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_HaveZeros(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                   Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).HaveZeros
      Else
        Return False
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_MaxValue(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                  Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        ' An empty SetAside falls back to the largest maximum across Training, Validation and
        ' Testing, skipping Validation or Testing when they hold no values. Example: a Training
        ' maximum of 8 and a Validation maximum of 12 (with 5 values) give 12. Training's maximum
        ' is the starting point even if Training is empty.
        If dataAllocationSet = DataAllocationSetEnum.SetAside AndAlso _
           m_Statistics(dataAllocationSet).CountOfValues = 0.0 Then 'Empty SetAside - get it from the other ones
          ' The value assigned to the property name is what the Get returns when it ends.
          Statistics_MaxValue = m_Statistics(DataAllocationSetEnum.Training).MaxValue
          If m_Statistics(DataAllocationSetEnum.Validation).CountOfValues > 0.0 AndAlso _
                        m_Statistics(DataAllocationSetEnum.Validation).MaxValue > Statistics_MaxValue Then
            Statistics_MaxValue = m_Statistics(DataAllocationSetEnum.Validation).MaxValue
          End If
          If m_Statistics(DataAllocationSetEnum.Testing).CountOfValues > 0.0 AndAlso _
                            m_Statistics(DataAllocationSetEnum.Testing).MaxValue > Statistics_MaxValue Then
            Statistics_MaxValue = m_Statistics(DataAllocationSetEnum.Testing).MaxValue
          End If
        Else
          Return m_Statistics(dataAllocationSet).MaxValue
        End If
      Else
        Return 0.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Mean(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                  Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Mean
      Else
        Return 0.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Median(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                  Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Median
      Else
        Return 0.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_MinValue(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                  Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        ' Mirrors Statistics_MaxValue: an empty SetAside starts from Training's minimum and takes
        ' any smaller minimum from a non-empty Validation or Testing set.
        If dataAllocationSet = DataAllocationSetEnum.SetAside AndAlso _
           m_Statistics(dataAllocationSet).CountOfValues = 0.0 Then 'Empty SetAside - get it from the other ones
          Statistics_MinValue = m_Statistics(DataAllocationSetEnum.Training).MinValue
          If m_Statistics(DataAllocationSetEnum.Validation).CountOfValues > 0.0 AndAlso _
                        m_Statistics(DataAllocationSetEnum.Validation).MinValue < Statistics_MinValue Then
            Statistics_MinValue = m_Statistics(DataAllocationSetEnum.Validation).MinValue
          End If
          If m_Statistics(DataAllocationSetEnum.Testing).CountOfValues > 0.0 AndAlso _
                            m_Statistics(DataAllocationSetEnum.Testing).MinValue < Statistics_MinValue Then
            Statistics_MinValue = m_Statistics(DataAllocationSetEnum.Testing).MinValue
          End If
        Else
          Return m_Statistics(dataAllocationSet).MinValue
        End If
      Else
        Return 0.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_AreaUnderROCCurve(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                        Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_AreaUnderROCCurve
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_Correlation(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                        Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_Correlation
      Else
        Return 0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_ErrorDistribution(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                          ByVal index As Integer, _
                                 Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_ErrorDistribution(index, connection)
      Else
        Return -1
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_MaximumAbsoluteError(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                                     Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    'Maximum Absolute Error  MAx = Max(AbsoulteError)
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_MaxAbsoluteError
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_MeanAbsoluteError(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                              Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

    'MAE = Sum(AbsoulteError)/Count
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_MeanAbsoluteError
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_MeanSquaredError(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                             Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

    'MSE = Sum((Output-DesiredValue)^2)/N
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_MeanSquaredError
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_NormalizedMeanAbsoluteError(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                                            Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    'NMAE  = MAE/(Max()-Min())
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_NormalizedMeanAbsoluteError
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_NormalizedRootMeanSquaredError(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                                              Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_NormalizedRootMeanSquaredError
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public ReadOnly Property Statistics_Neural_RootMeanSquaredError(ByVal dataAllocationSet As DataAllocationSetEnum, _
                                                 Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

    'RMSE  = sqrt(MSE)
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).Neural_RootMeanSquaredError
      Else
        Return -1.0
      End If

    End Get
  End Property

  ''' <summary>
  ''' Double.MaxValue signals that the set could not be loaded, since no real percentile can exceed
  ''' it.
  ''' </summary>
  Public ReadOnly Property Statistics_Percentile(ByVal percentile As Double, _
                                  Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                  Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        Return m_Statistics(dataAllocationSet).GetPercentile(percentile, connection)
      Else
        Return Double.MaxValue
      End If

    End Get
  End Property

  ''' <summary>
  ''' For an empty SetAside this pools the other sets: it adds up the counts and the sums of squared
  ''' errors from Training through Testing and takes the sample deviation sqrt(SSE / (n - 1)).
  ''' Example: counts 60, 20 and 20 with sums 200, 100 and 96 give sqrt(396 / 99) = 2. Fewer than
  ''' two values, or a negative sum, yields -1.
  ''' </summary>
  Public ReadOnly Property Statistics_StandardDeviation(Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                  Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get

      Dim Count As Integer
      Dim SumOfSquaredErrors As Double
      Dim SetIndex As DataAllocationSetEnum

      If Storage_LoadStatistics(False, connection) AndAlso _
         Not (m_Statistics(dataAllocationSet) Is Nothing) Then
        If dataAllocationSet = DataAllocationSetEnum.SetAside AndAlso _
           m_Statistics(dataAllocationSet).CountOfValues = 0.0 Then 'Empty SetAside - get it from the other ones
          Count = 0
          SumOfSquaredErrors = 0.0
          For SetIndex = DataAllocationSetEnum.Training To DataAllocationSetEnum.Testing
            Count += m_Statistics(SetIndex).CountOfValues
            SumOfSquaredErrors += m_Statistics(SetIndex).SumOfSquaredErrors
          Next
          If Count > 1 AndAlso SumOfSquaredErrors >= 0.0 Then
            Return System.Math.Sqrt(SumOfSquaredErrors / (Count - 1))
          Else
            Return -1.0
          End If
        Else
          Return m_Statistics(dataAllocationSet).StandardDeviation
        End If
      Else
        Return -1.0
      End If

    End Get
  End Property

  Public Function ScoreMultiplier_InputColumns(ByRef scoreBasisString As String) As Double
    'This is the score multiplier for ALL column types, and handles the initial score for a column
    'Relative to the project, the multiplier also takes into account the fact that the user may want to judge the selected columns
    '..to the ignored ones

    If m_UsageType = ColumnUsageTypeEnum.Input Then
      ' Input columns use the priority the user gave the raw input; every other usage is scored at
      ' Regular priority. scoreBasisString is passed by reference, so the priority helper can add
      ' its basis text to it.
      Return clsDPProcessingDefinitionParameter.ScoreMultiplierForPriority(m_RawInputPriority, scoreBasisString)
    Else
      'Handles: InputOrPreprocessingOutput (no preprocessign score since no preprocessing has yet taken place)
      'Handles Preprocessing output (no change since this column was already a member of the list)
      Return clsDPProcessingDefinitionParameter.ScoreMultiplierForPriority(clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular, scoreBasisString)
    End If

  End Function

  Public Function ScoreMultiplier_Neural(Optional ByRef scoreBasisString As String = "", _
                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    'This function presumes that the column is being evaluated for neural processing
    'Namely, we are acoutning only for statistics and contribution

    If Storage_LoadStatistics(False, connection) = True Then

      ' Neural outputs are scored from the Testing set's statistics and the project type. Because
      ' nothing is created here, a column with any missing set scores 0.
      Return m_Statistics(DataAllocationSetEnum.Testing).ScoreMultiplier_Neural(Me.ProjectType(connection), scoreBasisString)

    Else

      Return 0.0

    End If

  End Function

  ''' <summary>
  ''' Averages the input-score multipliers of all potential records the query returns for this
  ''' column and desiredColumnID; with desiredColumnID 0 the result is also cached as
  ''' m_OverallPotential. Example: potentials of 0.4, 0.6 and 0.8 average to 0.6 and set debugString
  ''' to "Pot(Avg0.600)". A single record is used as is, and no records give 0.
  ''' </summary>
  Public Function ScoreMultiplier_Potential(Optional ByVal desiredColumnID As Integer = 0, _
                                            Optional ByRef debugString As String = "", _
                                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    'This function calculates the highest potential that this column can have relative to the provided Desired Output column

    Const AVERAGE_POTENTIALS As Boolean = True

    Dim Success As Boolean = True
    Dim Multiplier As Double = 0.0

    If desiredColumnID = 0 AndAlso m_OverallPotential > 0.0 Then 'This is a shortcut that snags the overall potential if it's there in ND. This only occurs when a user is trying to calculate the overall potential
      Multiplier = m_OverallPotential
    Else

      Dim QueryString As String = clsDPNeuralPotential.QueryStringForInputID(m_ID, desiredColumnID)

      If QueryString <> "" Then
        Dim DataWrapper As clsDPDataSetWrapper = modDPGlobals.g_DBAccess.GetDataSetWrapper(QueryString, connection)
        If Not (DataWrapper Is Nothing) Then
          Try
            Dim Potential As clsDPNeuralPotential
            Dim Count As Integer

            Dim TempPotential As Double = 0.0
            Count = 0
            Do Until DataWrapper.EOF

              Potential = New clsDPNeuralPotential(DataWrapper)
              ' Each record's InputScoreMultiplier also receives debugString, which is replaced by
              ' the average tag when there is more than one record.
              TempPotential += Potential.InputScoreMultiplier(debugString)
              Count += 1
              DataWrapper.MoveNext()

            Loop

            ' AVERAGE_POTENTIALS is a constant True, so two or more records are always averaged
            ' rather than summed.
            If Count > 1 AndAlso AVERAGE_POTENTIALS = True Then
              Multiplier = TempPotential / Count
              debugString = "Pot(Avg" & Multiplier.ToString("F3") & ")"
            Else 'Should be one or 0
              Multiplier = TempPotential
            End If

            ' The cache write takes its own record lock and refresh, and the HandleChange result
            ' is not checked. A failed lock or an exception makes Success False, but the computed
            ' multiplier is still returned.
            If desiredColumnID = 0 Then 'Currently, only the overall potential gets cached
              If Storage_RequestRecordLockAndRefresh(connection, True) Then
                Try
                  m_OverallPotential = Multiplier
                  HandleChange(connection)
                Catch Excep As Exception
                  Success = False
                Finally
                  Storage_ReleaseRecordLock(connection)
                End Try
              Else
                Success = False
              End If
            End If

          Catch Excep As Exception
            Success = False
          Finally
            DataWrapper.Close()
            DataWrapper = Nothing
          End Try
        Else
          Success = False
        End If
      Else
        Success = False
      End If

    End If

    ' Failures here only produce a message; callers receive the multiplier, possibly 0, and cannot
    ' tell that the call failed.
    GenerateFailMessage(Success, "ScoreMultiplier_Potential")

    Return Multiplier

  End Function

  Public Function Statistics_SamplesQuery(Optional ByRef maxScore As Double = 0.0, _
                                          Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training, _
                                 Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String

    'Generate a query to retrieve samples from a column in descending order of potential contribution
    '..to the best possible Correlation, Min/Max, Score and Uniformity

    If Storage_LoadStatistics(False, connection) AndAlso _
       Not (m_Statistics(dataAllocationSet) Is Nothing) Then
      ' Delegates the SQL to the set's statistics with this column's name; maxScore is passed
      ' through by reference. Returns an empty string when the set cannot be loaded.
      Return m_Statistics(dataAllocationSet).SamplesQuery(m_ColumnName, maxScore, connection)
    Else
      Return ""
    End If

  End Function

#End Region

#Region " Scoring "

  Public Function UpdateScore(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                             Optional ByVal updatedImprovementChainState As Boolean = False, _
                             Optional ByVal deferHandleChange As Boolean = False, _
                             Optional ByRef experiment As clsDPExperiment = Nothing, _
                             Optional ByVal updateNeuralContriubutionCount As Boolean = False) As Boolean

    Dim Success As Boolean = True
    Dim Score As Double = 0.0
    Dim NewBasisString As String = ""
    Dim OriginalBasisString As String
    Dim Pos As Integer

    If Not experiment Is Nothing Then
      ' Only the reference is stored and m_ExperimentLoadedLocally is left unchanged, so
      ' ReleaseResources will not release the caller's experiment.
      m_Experiment = experiment
    End If

    'Code change in ND - score cannot be updated without a record lock, since the ImprovementChain code can change the score of one
    '..column as a part of performing this update
    If Storage_RequestRecordLockAndRefresh(connection, True) Then

      Try

        If m_UsageType = ColumnUsageTypeEnum.Input OrElse _
           m_UsageType = ColumnUsageTypeEnum.PreprocessingOutput Then
          Success = UpdateScore_Input(Score, NewBasisString, , , connection)
        ElseIf m_UsageType = ColumnUsageTypeEnum.NeuralOutput Then
          Score = ScoreMultiplier_Neural(NewBasisString, connection)
        Else
          Score = 0.0
          NewBasisString = ColumnUsageTypeEnumString(m_UsageType)
        End If

        OriginalBasisString = m_ScoreBasisString

        ' The stored basis ends in an "@state(penalty)" suffix, which is cut off so that it
        ' compares like for like with the new, unsuffixed basis.
        Pos = m_ScoreBasisString.IndexOf("@")
        If Pos > -1 Then
          OriginalBasisString = OriginalBasisString.Substring(0, Pos)
        End If

        Score *= SCORE_RANGE_MULTIPLIER 'All scores get stretched by the same factor

        ' Nothing is written when the stretched score and the basis are both unchanged, unless the
        ' caller forces a pass to apply a new chain state or recount contributions. Exit Try still
        ' releases the lock in the Finally block.
        If Score = m_ImprovementChainScore AndAlso _
           NewBasisString = OriginalBasisString AndAlso _
           updatedImprovementChainState = False AndAlso _
           updateNeuralContriubutionCount = False Then
          Exit Try 'No change - return right away
        End If

        If m_UsageType = ColumnUsageTypeEnum.Input OrElse _
           m_UsageType = ColumnUsageTypeEnum.PreprocessingOutput Then
          ' Refreshed only for the usages that receive model contributions, and only on passes
          ' that go on to write.
          m_NeuralContributionCount = modDPDatabase.Database_NeuralModelContributionCountForInputID(m_ID, -1, connection)
        End If

        If m_ImprovementChainScore <> Score Then
          m_ImprovementChainScore = Score
          m_ScorePropagated = False 'Changed - need to reset score propagated in experiment
        End If
        If m_ImprovementChainColumnID = 0 Then
          m_ImprovementChainColumnID = m_ID
        End If
        ' Promotion happens before the penalty lookup below, so this method never multiplies by
        ' the Unscored factor of 0.
        If m_ImprovementChainState = ImprovementChainStateEnum.Unscored Then 'If the score is de facto nonzero, then this column's improvement chain becomes scored (but can still be one of the other states)
          m_ImprovementChainState = ImprovementChainStateEnum.InitialScore
        End If

        Score *= ImprovementChainStateEnumPenaltyValue(m_ImprovementChainState)

        ' The update time moves only when the penalised score changes; a state change that leaves
        ' m_Score equal keeps the old time.
        If Score <> m_Score Then
          m_Score = Score
          m_ScorePropagated = False 'Changed - need to reset score propagated in experiment
          m_LastScoreUpdateTime = modDPGlobals.g_DBAccess.GetDatabaseTime(connection)
        End If

        ' Rebuilt on every pass that reaches this point, e.g. "INPUT(0.600 from ...)@Best(1)". It
        ' is stored with a 255-character limit.
        m_ScoreBasisString = NewBasisString & "@" & ImprovementChainStateEnumPenaltyString(m_ImprovementChainState) & "(" & _
                         ImprovementChainStateEnumPenaltyValue(m_ImprovementChainState) & ")"

        ' SetState and SetImprovementChainState pass deferHandleChange because they call
        ' HandleChange themselves, so the record is written only once.
        If deferHandleChange = False Then
          If HandleChange(connection) = False Then
            Success = False
          End If
        End If

        ' A column holding BestVariation checks the chain's top pre-penalty score, ignoring
        ' Duplicate and Unscored members. If another column leads, this one is demoted to
        ' AlternateVariation, and that call reruns UpdateScore with the 0.5 penalty. The check
        ' runs after the HandleChange above.
        If m_ImprovementChainState = ImprovementChainStateEnum.BestVariation Then 'Special case - if this one was just designated the top, then check if a better one exists
          Dim NewTopID As Integer
          Dim BestScore As Double = 0.0
          Dim ImprovementChainColumnID As Integer = m_ImprovementChainColumnID
          NewTopID = modDPDatabase.Database_ExperimentColumnIDForBestImprovementChainScore(ImprovementChainColumnID, BestScore, connection)
          If NewTopID <> Me.m_ID Then 'Not the best - change from best variation
            If SetImprovementChainState(ImprovementChainStateEnum.AlternateVariation, connection) = False Then
              Success = False
            End If
          End If
        End If

      Catch Excep As Exception
        Success = False
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try

    Else
      Success = False
    End If

    GenerateFailMessage(Success, [MethodBase].GetCurrentMethod)

    Return Success

  End Function

  ''' <summary>
  ''' Computes an input column's raw score: the priority multiplier times the stronger of two
  ''' signals. One signal is the neural potential, scaled by the experiment's neural potential
  ''' ratio; the other is the best neural contribution multiplier. Model contributions are tried
  ''' first, and output contributions only when the model multiplier is 0. The basis string records
  ''' which signal won.
  ''' </summary>
  Protected Function UpdateScore_Input(ByRef newScore As Double, _
                                       ByRef newScoreBasisString As String, _
                                       Optional ByVal modelPartialIndex As Integer = 0, _
                                       Optional ByVal desiredColumnID As Integer = 0, _
                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    'Score for this column is a multiplier of the usefulness of this column, relative to the project as a whole, and the usefulness
    '..of this column to the input pure list, together with the fact that repeated columns become less filure
    Dim Success As Boolean = True
    Dim Potential As Double
    Dim DebugString As String
    Dim InputMultiplier As Double

    newScore = ScoreMultiplier_InputColumns(newScoreBasisString)

    DebugString = ""
    ' desiredColumnID 0 lets ScoreMultiplier_Potential use, or refresh, the cached overall
    ' potential.
    Potential = ScoreMultiplier_Potential(desiredColumnID, DebugString, connection)

    InputMultiplier = 0.0
    Dim InputString As String = ""
    ' In lockstep mode the top model contribution is cached on the object after the first lookup
    ' and reused by later calls. A partitioned lookup is not cached.
    Dim TopModelContribution As clsDPNeuralModelContribution
    If modelPartialIndex = 0 Then
      If m_TopNeuralModelContribution Is Nothing Then
        m_TopNeuralModelContribution = modDPDatabase.Database_BestNeuralModelContributionlForInput(m_ID, modelPartialIndex, connection)
      End If
      TopModelContribution = m_TopNeuralModelContribution
    Else
      TopModelContribution = modDPDatabase.Database_BestNeuralModelContributionlForInput(m_ID, modelPartialIndex, connection)
    End If
    If Not (TopModelContribution Is Nothing) Then
      InputMultiplier = TopModelContribution.InputScoreMultiplier(InputString)
      If modelPartialIndex = 0 Then 'In lockstep only - get WHICH model was best
        m_BestNeuralContributionModelID = TopModelContribution.ModelID
      End If
    End If

    If InputMultiplier = 0.0 Then 'No model contribution found - move onto output contribution
      Dim TopOutputContribution As clsDPNeuralOutputContribution
      If modelPartialIndex = 0 Then
        If m_TopNeuralOutputContribution Is Nothing Then
          m_TopNeuralOutputContribution = modDPDatabase.Database_BestNeuralOutputContributionlForInput(m_ID, desiredColumnID, connection)
        End If
        TopOutputContribution = m_TopNeuralOutputContribution
      Else
        TopOutputContribution = modDPDatabase.Database_BestNeuralOutputContributionlForInput(m_ID, desiredColumnID, connection)
      End If
      If Not (TopOutputContribution Is Nothing) Then
        InputMultiplier = TopOutputContribution.InputScoreMultiplier(InputString)
      End If
    End If

    If Success = True Then
      ' There are four cases. With no signal the score is 0 and the basis gets "*PendPot". With
      ' potential only, the score is multiplied by potential times ratio; with a contribution
      ' only, by the contribution. With both, whichever of potential times ratio and the
      ' contribution is larger wins. Example: base 1.0, potential 0.5 and ratio 1.2 give 0.6,
      ' which loses to a contribution of 0.7, so the score is 0.7; a tie also goes to the
      ' contribution.
      If Potential = 0.0 AndAlso _
         InputMultiplier = 0.0 Then
        newScore = 0.0
        newScoreBasisString &= "*PendPot"
      ElseIf InputMultiplier = 0.0 Then
        Dim NeuralPotentialRatio As Double = Me.ExperimentNeuralPotentialRatio(connection)
        If NeuralPotentialRatio > 0 Then
          Potential *= NeuralPotentialRatio
          DebugString = DebugString & "*NPR(" & NeuralPotentialRatio.ToString("F1") & ")"
        End If
        newScore *= Potential
        newScoreBasisString &= "*" & DebugString
      ElseIf Potential = 0.0 Then
        newScore *= InputMultiplier
        newScoreBasisString &= "*" & InputString
      Else
        Dim DualMultiplier As Double = Potential
        Dim NeuralPotentialRatio As Double = Me.ExperimentNeuralPotentialRatio(connection)
        If NeuralPotentialRatio > 0 Then
          DualMultiplier *= NeuralPotentialRatio
          DebugString = DebugString & "*NPR(" & NeuralPotentialRatio.ToString("F1") & ")"
        End If
        If DualMultiplier > InputMultiplier Then
          newScore *= DualMultiplier
          newScoreBasisString &= "*[" & DebugString & ">" & InputString & "]"
        Else 'Equal goes to the contribution
          newScore *= InputMultiplier
          newScoreBasisString &= "*[" & InputString & ">" & DebugString & "]"
        End If
      End If
    End If

    ' Wraps the result, e.g. "INPUT(0.700 from <priority>*[<contribution>><potential>])"; Score
    ' and UpdateScore then add their own "#index:" prefix or "@" suffix.
    newScoreBasisString = "INPUT(" & newScore.ToString("F3") & " from " & newScoreBasisString & ")"

    GenerateFailMessage(Success, [MethodBase].GetCurrentMethod)

    Return Success

  End Function

#End Region

#Region " Database Maintenance "

  Public Function CanPerformGarbageCollection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                              Optional ByVal forTask As Boolean = False) As Boolean
    'This function checks only if the column itself is available for garbage collection
    Dim SourceTask As clsDPTask

    ' Decides whether this column alone may be garbage collected. A column produced by a task
    ' defers to that task unless forTask is set. Otherwise only PreprocessingOutput and
    ' NeuralOutput columns qualify, and only when they hold values, have a nonzero score and are
    ' not referenced by an active task or model.
    If forTask = False AndAlso m_SourceTaskID > 0 Then
      SourceTask = modDPDatabase.Database_TaskForID(m_SourceTaskID, connection)
      If SourceTask Is Nothing Then
        CanPerformGarbageCollection = False
      Else
        ' The loaded task is released as soon as its answer is known.
        CanPerformGarbageCollection = SourceTask.CanPerformGarbageCollection(connection)
        SourceTask.ReleaseResources()
      End If
    ElseIf m_UsageType <> ColumnUsageTypeEnum.PreprocessingOutput AndAlso _
           m_UsageType <> ColumnUsageTypeEnum.NeuralOutput Then
      CanPerformGarbageCollection = False
    ElseIf m_State = ColumnStateEnum.Unavailable OrElse _
           m_State = ColumnStateEnum.GarbageCollected OrElse _
           m_Score = 0.0 Then
      CanPerformGarbageCollection = False
    ElseIf modDPDatabase.Database_ExperimentColumnIDUsedInActiveTask(m_ID, connection) Then
      CanPerformGarbageCollection = False
    ElseIf modDPDatabase.Database_ExperimentColumnIDUsedInActiveModel(m_ID, connection) Then
      CanPerformGarbageCollection = False
    Else
      CanPerformGarbageCollection = True
    End If

  End Function

  Public Function RequestGarbageCollection(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                           Optional ByVal forTask As Boolean = False, _
                                           Optional ByRef columnGarbageCollected As Boolean = False) As Boolean
    'Returns true if the column, statistics and project data table were garbage collected
    'OR if the column was deemed not available for any reason (so it is not available)
    'If one of the three fails, then false is returned

    Dim Success As Boolean = True
    ' Garbage collects the column, or asks the source task to do so unless forTask is set. Under
    ' the record lock the project data table is collected first, and only then is the column
    ' marked GarbageCollected, so a failed table collection leaves the column in its current
    ' state. A column that may not be collected returns True with columnGarbageCollected False.
    Dim FailMessage As String = ""
    Dim SourceTask As clsDPTask

    columnGarbageCollected = False

    Try

      If forTask = False AndAlso m_SourceTaskID > 0 Then
        SourceTask = modDPDatabase.Database_TaskForID(m_SourceTaskID, connection)
        If SourceTask Is Nothing Then
          Success = False
        Else
          Success = SourceTask.RequestGarbageCollection(connection)
          SourceTask.ReleaseResources()
        End If
        Exit Try
      End If

      If Storage_RequestRecordLockAndRefresh(connection, True) Then

        Try

          ' Called with forTask left at False, so when m_SourceTaskID is set this check consults
          ' the source task's own CanPerformGarbageCollection.
          If CanPerformGarbageCollection(connection) Then

            ' If the project data table cannot be loaded, the column is still marked as collected.
            If Storage_LoadProjectDataTable(connection) Then
              If Not m_ProjectDataTable.RequestGarbageCollection(connection) Then
                Success = False
                FailMessage = "Project data table failed."
              End If
            End If

            If Success Then
              If SetState(ColumnStateEnum.GarbageCollected, connection) = False Then
                Success = False
                FailMessage = "Set state failed."
              Else
                columnGarbageCollected = True
              End If
            End If

          End If

        Catch Excep As Exception
          Success = False
          FailMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod)
        Finally
          Storage_ReleaseRecordLock(connection)
        End Try

      Else
        Success = False
        FailMessage = "Could not lock record."
      End If

    Catch Excep As Exception
      Success = False
      FailMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod)
    End Try

    GenerateFailMessage(Success, [MethodBase].GetCurrentMethod, FailMessage)

    Return Success

  End Function

  Private Function QueryPercentileValue(Optional ByVal percentile As Double = 50.0, _
                                       Optional ByVal dataAllocation As clsDPDataAllocation = Nothing, _
                                       Optional ByVal dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.All, _
                             Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                             Optional ByRef success As Boolean = True, _
                             Optional ByRef errorMessage As String = "") As Double
    'Returns the value at a specified percentile

    success = True

    ' Fetches one percentile of this column's values, optionally limited to the rows routed into
    ' dataAllocationSet. At 0 or below it returns the minimum, and at 100 or above the maximum,
    ' using SELECT TOP 1 in ascending or descending order. In between it takes the lowest
    ' percentile PERCENT of rows and returns the largest of them. Example: 30 over 10 rows takes
    ' the 3 smallest values and returns the third smallest.
    Dim Query As String
    Dim FilterBasedOnDataAllocation As Boolean = False

    If percentile <= 0 OrElse percentile >= SCORE_RANGE_MULTIPLIER Then
      Query = "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Me.TableName(connection), m_ColumnName)
      Query &= " FROM " & Me.TableName(connection)
      If Not (dataAllocation Is Nothing) AndAlso dataAllocationSet <> DataAllocationSetEnum.All AndAlso _
         dataAllocation.RoutingTableName(connection, False) <> "" Then
        ' In both query forms, a set with no rows makes the result 0.0 with success left True,
        ' instead of querying the unfiltered table.
        If dataAllocation.NumberOfRows(dataAllocationSet) = 0 Then
          FilterBasedOnDataAllocation = True
        Else
          ' Rows are matched by joining the routing table's TargetRow to this table's ID, and kept
          ' only between the set's FirstRow and LastRow inclusive.
          Query &= " INNER JOIN " & dataAllocation.RoutingTableName(connection, True) & _
                   " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", dataAllocation.RoutingTableName(connection, True), "TargetRow") & _
                   " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Me.TableName(connection), s_ID)

          Query &= " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", dataAllocation.RoutingTableName(connection, True), "TargetRow") & _
                   " >= " & dataAllocation.FirstRow(dataAllocationSet)
          Query &= " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", dataAllocation.RoutingTableName(connection, True), "TargetRow") & _
                   " <= " & dataAllocation.LastRow(dataAllocationSet)
        End If
      End If
      Query &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Me.TableName(connection), m_ColumnName)
      If percentile >= SCORE_RANGE_MULTIPLIER Then
        Query &= " DESC"
      End If
    Else
      Query = "SELECT TOP 1 DATA FROM "
      ' The percentile value is concatenated straight into TOP ... PERCENT, so fractional
      ' percentiles reach the SQL as written.
      Query &= "(SELECT TOP " & percentile & " PERCENT "
      Query &= clsDPDatabaseAccess.ConstructColumnNameForQuery("", Me.TableName(connection), m_ColumnName) & " AS DATA"
      Query &= " FROM " & Me.TableName(connection)
      If Not (dataAllocation Is Nothing) AndAlso dataAllocationSet <> DataAllocationSetEnum.All AndAlso _
         dataAllocation.RoutingTableName(connection, False) <> "" Then
        If dataAllocation.NumberOfRows(dataAllocationSet) = 0 Then
          FilterBasedOnDataAllocation = True
        Else
          Query &= " INNER JOIN " & dataAllocation.RoutingTableName(connection, True) & _
                   " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", dataAllocation.RoutingTableName(connection, True), "TargetRow") & _
                   " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Me.TableName(connection), s_ID)

          Query &= " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", dataAllocation.RoutingTableName(connection, True), "TargetRow") & _
                   " >= " & dataAllocation.FirstRow(dataAllocationSet)
          Query &= " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", dataAllocation.RoutingTableName(connection, True), "TargetRow") & _
                   " <= " & dataAllocation.LastRow(dataAllocationSet)

        End If
      End If
      Query &= " ORDER BY DATA) AS A"
      Query &= " ORDER BY DATA DESC"

    End If

    If FilterBasedOnDataAllocation = True Then
      QueryPercentileValue = 0.0
    ElseIf Not (modDPGlobals.g_DBAccess Is Nothing) Then
      ' A failed query sets success to False and fills errorMessage; the 0.0 default is what comes
      ' back in that case.
      QueryPercentileValue = g_DBAccess.GetSingleValueAsDouble(Query, connection, 0.0, 60, success, percentile & "th Percentile", False, False, errorMessage)
    Else
      QueryPercentileValue = 0.0
      success = False
      errorMessage = "Database not available"
    End If

  End Function

#End Region

#Region " Storage "

  Protected Overrides Function Storage_ClassSupportsRecordLocking() As Boolean
    ' Returning True makes this class take part in the base class's record locking, which the
    ' setters, UpdateScore and garbage collection use.
    Return True
  End Function

  Protected Overrides Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", _
                                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                                    Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
    ' Deletes everything that refers to this column, in this order: neural model contributions,
    ' output contributions, potentials, input column links, task columns, model inputs, then
    ' statistics records. Each kind is read fully into a list and the reader is closed before any
    ' delete runs. A stop request from threadController ends the current loop with False and also
    ' suppresses the failure message.
    Dim Success As Boolean = True

    Dim NeuralModelContributionList As List(Of clsDPNeuralModelContribution)

    'Delete dependent Neural Model ProjectDatas
    If Success Then
      NeuralModelContributionList = New List(Of clsDPNeuralModelContribution)
      Dim QueryString As String = clsDPNeuralModelContribution.QueryStringForInputID(ID)
      If QueryString <> "" Then
        Dim DataWrapper As clsDPDataSetWrapper
        DataWrapper = g_DBAccess.GetDataSetWrapper(QueryString)
        If Not (DataWrapper Is Nothing) Then
          Try
            Do Until DataWrapper.EOF
              NeuralModelContributionList.Add(New clsDPNeuralModelContribution(DataWrapper))
              DataWrapper.MoveNext()
            Loop
          Catch Excep As Exception
            Success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod, "clsDPTask")
          Finally
            DataWrapper.Close()
            DataWrapper = Nothing
          End Try
        Else
          Success = False
          errorMessage = "Could not access model contributions: " & g_DBAccess.GetLastError
        End If
      Else
        Success = False
        errorMessage = "Could not get clsDPNeuralModelContribution query."
      End If
    End If

    If Success Then
      Dim NeuralModelContribution As clsDPNeuralModelContribution
      For Each NeuralModelContribution In NeuralModelContributionList
        If Not threadController Is Nothing AndAlso threadController.StopRequested Then
          Success = False
          Exit For
        ElseIf NeuralModelContribution.Storage_Delete(errorMessage, connection, threadController) = False Then
          Success = False
          Exit For
        End If
      Next
    End If

    Dim NeuralOutputContributionList As List(Of clsDPNeuralOutputContribution)

    If Success Then
      NeuralOutputContributionList = New List(Of clsDPNeuralOutputContribution)
      Dim QueryString As String = clsDPNeuralOutputContribution.QueryStringForInputID(ID)
      If QueryString <> "" Then
        Dim DataWrapper As clsDPDataSetWrapper
        DataWrapper = g_DBAccess.GetDataSetWrapper(QueryString)
        If Not (DataWrapper Is Nothing) Then
          Try
            Do Until DataWrapper.EOF
              NeuralOutputContributionList.Add(New clsDPNeuralOutputContribution(DataWrapper))
              DataWrapper.MoveNext()
            Loop
          Catch Excep As Exception
            Success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod, "clsDPTask")
          Finally
            DataWrapper.Close()
            DataWrapper = Nothing
          End Try
        Else
          Success = False
          errorMessage = "Could not access output contributions: " & g_DBAccess.GetLastError
        End If
      Else
        Success = False
        errorMessage = "Could not get clsDPNeuralOutputContribution query."
      End If
    End If

    If Success Then
      Dim NeuralOutputContribution As clsDPNeuralOutputContribution
      For Each NeuralOutputContribution In NeuralOutputContributionList
        If Not threadController Is Nothing AndAlso threadController.StopRequested Then
          Success = False
          Exit For
        ElseIf NeuralOutputContribution.Storage_Delete(errorMessage, connection, threadController) = False Then
          Success = False
          Exit For
        End If
      Next
    End If

    Dim NeuralPotentialList As List(Of clsDPNeuralPotential)

    If Success Then
      NeuralPotentialList = New List(Of clsDPNeuralPotential)
      Dim QueryString As String = clsDPNeuralPotential.QueryStringForInputID(ID)
      If QueryString <> "" Then
        Dim DataWrapper As clsDPDataSetWrapper
        DataWrapper = g_DBAccess.GetDataSetWrapper(QueryString)
        If Not (DataWrapper Is Nothing) Then
          Try
            Do Until DataWrapper.EOF
              NeuralPotentialList.Add(New clsDPNeuralPotential(DataWrapper))
              DataWrapper.MoveNext()
            Loop
          Catch Excep As Exception
            Success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod, "clsDPTask")
          Finally
            DataWrapper.Close()
            DataWrapper = Nothing
          End Try
        Else
          Success = False
          errorMessage = "Could not access potentials: " & g_DBAccess.GetLastError
        End If
      Else
        Success = False
        errorMessage = "Could not get clsDPNeuralPotential query."
      End If
    End If

    If Success Then
      Dim NeuralPotential As clsDPNeuralPotential
      For Each NeuralPotential In NeuralPotentialList
        If Not threadController Is Nothing AndAlso threadController.StopRequested Then
          Success = False
          Exit For
        ElseIf NeuralPotential.Storage_Delete(errorMessage, connection, threadController) = False Then
          Success = False
          Exit For
        End If
      Next
    End If

    ' Input links are removed with a single SQL statement, and this step runs even after an
    ' earlier failure.
    If Storage_Delete_InputColumns(connection) = False Then
      Success = False
      errorMessage = "Could not delete input columns list."
    End If

    'Delete Task Columns that refer to this ExperimentColumn
    Dim TaskColumnList As List(Of clsDPTaskColumn)
    If Success Then
      TaskColumnList = New List(Of clsDPTaskColumn)
      Dim QueryString As String = clsDPTaskColumn.QueryStringForExperimentColumnID(ID, clsDPTaskColumn.UsageTypeEnum.Unset)
      If QueryString <> "" Then
        Dim DataWrapper As clsDPDataSetWrapper
        DataWrapper = g_DBAccess.GetDataSetWrapper(QueryString)
        If Not (DataWrapper Is Nothing) Then
          Try
            Do Until DataWrapper.EOF
              TaskColumnList.Add(New clsDPTaskColumn(DataWrapper))
              DataWrapper.MoveNext()
            Loop
          Catch Excep As Exception
            Success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod, Object_ClassNameConst)
          Finally
            DataWrapper.Close()
            DataWrapper = Nothing
          End Try
        Else
          Success = False
          errorMessage = "Could not access task columns: " & g_DBAccess.GetLastError
        End If
      Else
        Success = False
        errorMessage = "Could not get clsDPTaskColumn query."
      End If
    End If

    If Success Then
      Dim TaskColumn As clsDPTaskColumn
      For Each TaskColumn In TaskColumnList
        If Not threadController Is Nothing AndAlso threadController.StopRequested Then
          Success = False
          Exit For
        ElseIf TaskColumn.Storage_Delete(errorMessage, connection, threadController) = False Then
          Success = False
          Exit For
        End If
      Next
    End If

    Dim ModelInputList As List(Of clsDPModelInput)

    If Success Then
      ModelInputList = New List(Of clsDPModelInput)
      Dim QueryString As String = clsDPModelInput.QueryStringForExperimentColumnID(ID)
      If QueryString <> "" Then
        Dim DataWrapper As clsDPDataSetWrapper
        DataWrapper = g_DBAccess.GetDataSetWrapper(QueryString)
        If Not (DataWrapper Is Nothing) Then
          Try
            Do Until DataWrapper.EOF
              ModelInputList.Add(New clsDPModelInput(DataWrapper))
              DataWrapper.MoveNext()
            Loop
          Catch Excep As Exception
            Success = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod, Object_ClassNameConst)
          Finally
            DataWrapper.Close()
            DataWrapper = Nothing
          End Try
        Else
          Success = False
          errorMessage = "Could not access model inputs: " & g_DBAccess.GetLastError
        End If
      Else
        Success = False
        errorMessage = "Could not get clsDPModelInput query."
      End If
    End If

    If Success Then
      Dim ModelInput As clsDPModelInput
      For Each ModelInput In ModelInputList
        If Not threadController Is Nothing AndAlso threadController.StopRequested Then
          Success = False
          Exit For
        ElseIf ModelInput.Storage_Delete(errorMessage, connection, threadController) = False Then
          Success = False
          Exit For
        End If
      Next
    End If

    'Delete statistics
    If Storage_LoadStatistics(False, connection) Then

      ' Statistics are deleted only if every set loads without creating anything. A stop request
      ' marks failure and skips a set's delete, but the loop still goes through the remaining
      ' sets.
      Dim SetIndex As DataAllocationSetEnum
      For SetIndex = DataAllocationSetEnum.Training To DataAllocationSetEnum.SetAside
        If Not threadController Is Nothing AndAlso threadController.StopRequested Then
          Success = False
        ElseIf m_Statistics(SetIndex).Storage_Delete(errorMessage, connection, threadController) = False Then
          Success = False
        End If
      Next

    End If

    'Return result
    GenerateFailMessage(Success OrElse (Not threadController Is Nothing AndAlso threadController.StopRequested), [MethodBase].GetCurrentMethod, errorMessage)

    Return Success

  End Function

  Protected Function Storage_Delete_InputColumns(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Removes every input link row for this column with one statement; an empty query string
    ' counts as failure.
    Dim Success As Boolean = True
    Dim FailMessage As String = ""
    Dim QueryString As String

    QueryString = clsDPInputColumn.QueryStringToDeleteExperimentColumnID(ID)
    If QueryString <> "" Then
      Success = g_DBAccess.ExecuteSQL(QueryString, FailMessage, connection)
    Else
      Success = False
      FailMessage = "Could not get delete query."
    End If

    GenerateFailMessage(Success, [MethodBase].GetCurrentMethod, FailMessage)

    Return Success

  End Function

  Protected Function Storage_LoadExperiment(Optional ByVal forceRefresh As Boolean = False, _
                                       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Loads and caches the experiment once, marking it as owned; with forceRefresh an already
    ' loaded experiment is refreshed in place. Fails when m_ExperimentID is 0 or negative.
    Dim Success As Boolean = True

    If m_ExperimentID > 0 Then
      If m_Experiment Is Nothing Then
        m_Experiment = modDPDatabase.Database_ExperimentForID(m_ExperimentID, connection)
        Success = Not (m_Experiment Is Nothing)
        m_ExperimentLoadedLocally = True
      ElseIf forceRefresh = True Then
        Success = m_Experiment.Storage_Refresh(connection)
      End If
    Else
      Success = False
    End If

    Return Success

  End Function

  Protected Function Storage_LoadInputColumnList(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim Success As Boolean = True

    If m_InputColumnList Is Nothing Then

      m_InputColumnList = New List(Of clsDPInputColumn)

      Dim QueryString As String = clsDPInputColumn.QueryStringForExperimentColumnID(ID)
      If QueryString <> "" Then
        Dim DataWrapper As clsDPDataSetWrapper
        DataWrapper = g_DBAccess.GetDataSetWrapper(QueryString, connection)
        If Not (DataWrapper Is Nothing) Then
          Try
            Do Until DataWrapper.EOF
              m_InputColumnList.Add(New clsDPInputColumn(DataWrapper))
              DataWrapper.MoveNext()
            Loop
          Catch Excep As Exception
            Success = False
          Finally
            DataWrapper.Close()
            DataWrapper = Nothing
          End Try
        Else
          Success = False
        End If
      Else
        Success = False
      End If

      ' A failed or partial load resets the list to Nothing, so the next access retries instead of
      ' returning a partial list.
      If Success = False Then
        m_InputColumnList = Nothing
      End If

    End If

    Return Success

  End Function

  Protected Function Storage_LoadProjectDataTable(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Loads and caches the project data table once and marks it as owned; fails when
    ' m_ProjectDataTableID is not above 0.
    Dim Success As Boolean = True

    If m_ProjectDataTable Is Nothing Then
      If m_ProjectDataTableID > 0 Then
        m_ProjectDataTable = modDPDatabase.Database_ProjectDataTableForID(m_ProjectDataTableID, connection)
        m_ProjectDataTableLoadedLocally = True
        Success = Not m_ProjectDataTable Is Nothing
      Else
        Success = False
      End If
    End If

    Return Success

  End Function

  Public Function Storage_LoadSourceTask(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Caches the source task in the same way but does not flag it as owned; ReleaseResources
    ' releases it regardless.
    Dim Success As Boolean = True

    If m_SourceTask Is Nothing Then
      If m_SourceTaskID > 0 Then
        m_SourceTask = modDPDatabase.Database_TaskForID(m_SourceTaskID, connection)
        Success = Not m_SourceTask Is Nothing
      Else
        Success = False
      End If
    End If

    Return Success

  End Function

  Protected Function Storage_LoadStatistics(Optional ByVal createOnNotFound As Boolean = True, _
                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Fills each empty statistics slot from the database. If a record is missing while the state
    ' claims statistics exist, the state is first pulled back to ValuesAvailable. The method then
    ' creates a new record when createOnNotFound is set, or fails otherwise; the read-only
    ' accessors pass False so they only fail. Slots already loaded stay cached even when a later
    ' set fails.
    Dim FailMessage As String = ""
    Dim Success As Boolean = True
    Dim NoStatisticsExpected As Boolean = False
    Dim SetIndex As DataAllocationSetEnum

    For SetIndex = DataAllocationSetEnum.Training To DataAllocationSetEnum.SetAside

      If m_Statistics(SetIndex) Is Nothing Then
        Dim QueryString As String = clsDPExperimentColumnStatistics.QueryStringForExperimentColumnIDAndType(m_ID, SetIndex)
        If Not QueryString = "" Then
          Dim DataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(QueryString, connection)
          If Not (DataWrapper Is Nothing) Then
            Try
              If Not DataWrapper.EOF Then
                m_Statistics(SetIndex) = New clsDPExperimentColumnStatistics(DataWrapper)
              End If
            Catch Excep As Exception
              Success = False
              FailMessage = clsDPMessage.GenerateExceptionMessageText(Excep, [MethodBase].GetCurrentMethod)
            Finally
              DataWrapper.Close()
              DataWrapper = Nothing
            End Try
          Else
            Success = False
            FailMessage = "Could not access data allocations: " & g_DBAccess.GetLastError
          End If
        Else
          Success = False
          FailMessage = "Could not get query."
        End If

        ' Once an earlier set has failed, Success is False, so later missing sets are neither
        ' created nor reported here.
        If Success = True AndAlso m_Statistics(SetIndex) Is Nothing Then 'Not found - are we expected to create it?
          If m_State > ColumnStateEnum.ValuesAvailable Then 'Should not occur
            ' Dropping to ValuesAvailable does not trigger a rescore, because SetState rescores
            ' only from SinglePassStatisticsAvailable up.
            If SetState(ColumnStateEnum.ValuesAvailable, connection) = False Then
              FailMessage = "Statistics set not found when state already advanced."
            End If
          End If
          If createOnNotFound = True Then
            m_Statistics(SetIndex) = New clsDPExperimentColumnStatistics(m_ID, SetIndex, connection)
          Else
            NoStatisticsExpected = True
            If Success Then 'If we already set the fail message yet weren't expecting any statistics, don't set it again here
              Success = False
              FailMessage = "Statistics expected, but not advanced to state."
            End If
          End If
        End If

      End If

    Next

    ' When statistics were simply not expected, no fail message is raised even though False is
    ' returned.
    GenerateFailMessage(Success OrElse NoStatisticsExpected = True, "Storage_LoadStatistics", FailMessage)


    Return Success

  End Function

  Public Overrides Function Storage_Refresh(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Adds nothing to the base refresh.
    Dim Success As Boolean = MyBase.Storage_Refresh(connection)

    Return Success

  End Function

  Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, _
                                                           ByRef errorMessage As String) As Boolean

    ' Reads every stored field by its s_ column name. The field set must stay in step with
    ' Storage_Write_ClassSpecific and Storage_VerifyTable_ClassSpecific, or a field keeps its old
    ' in-memory value on reload. Enum fields are assigned straight from the stored integers.
    Dim Success As Boolean = True

    m_ColumnName = dataWrapper.Value(s_ColumnName)
    m_DisplayName = dataWrapper.Value(s_DisplayName)
    m_UsageType = dataWrapper.Value(s_UsageType)
    m_ValueType = dataWrapper.Value(s_ValueType)
    m_ExperimentID = dataWrapper.Value(s_ExperimentID)
    m_ProjectDataTableID = dataWrapper.Value(s_ProjectDataTableID)
    m_ProcessingListID = dataWrapper.Value(s_ProcessingListID)
    m_State = dataWrapper.Value(s_State)
    m_BaseTasksGenerated = dataWrapper.Value(s_BaseTasksGenerated)
    m_SourceTaskID = dataWrapper.Value(s_SourceTaskID)
    m_SourceSubtaskNumber = dataWrapper.Value(s_SourceSubtaskNumber)
    m_RawInputPriority = dataWrapper.Value(s_RawInputPriority)
    m_Score = dataWrapper.Value(s_Score)
    m_ScoreBasisString = dataWrapper.Value(s_ScoreBasisString)
    m_ScorePropagated = dataWrapper.Value(s_ScorePropagated)
    m_ProcessingDepth = dataWrapper.Value(s_ProcessingDepth)
    m_NeuralContributionCount = dataWrapper.Value(s_NeuralContributionCount)
    m_BestNeuralContributionModelID = dataWrapper.Value(s_BestNeuralContributionModelID)
    m_OverallPotential = dataWrapper.Value(s_OverallPotential)
    m_ImprovementChainColumnID = dataWrapper.Value(s_ImprovementChainColumnID)
    m_ImprovementChainScore = dataWrapper.Value(s_ImprovementChainScore)
    m_ImprovementChainState = dataWrapper.Value(s_ImprovementChainState)
    m_LastScoreUpdateTime = dataWrapper.Value(s_LastScoreUpdateTime)

    Return Success

  End Function

  Protected Function Storage_SaveInputColumnList(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    ' Writes the pending input links once the column row exists, stamping each link with Me.ID. A
    ' link that already has an ID or ExperimentColumnID is skipped and makes the result False, and
    ' a missing list also returns False.
    Dim Success As Boolean = True
    Dim InputColumn As clsDPInputColumn

    If Not (m_InputColumnList Is Nothing) Then
      For Each InputColumn In m_InputColumnList
        If InputColumn.ID <> 0 OrElse InputColumn.ExperimentColumnID <> 0 Then
          Success = False 'Should not occur - this function is only designed to be called during a PENDING Create
        Else
          InputColumn.ExperimentColumnID = Me.ID
          If InputColumn.Storage_Add(connection) = False Then
            Success = False
          End If
        End If
      Next
    Else
      Success = False
    End If

    Return Success

  End Function

  Public Overrides ReadOnly Property Storage_TableName() As String
    Get
      Return Storage_TableNameConst
    End Get
  End Property

  Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, _
                                                               ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
    ' Declares the table's numbered indices, several of which match the filters of the query
    ' builders below. Index 2 matches QueryStringForProjectDataTableID, 3 matches
    ' QueryStringForScorePropagationNeeded, 5 QueryStringForProcessingListID, 6
    ' QueryStringForSourceTaskID, 7 and 8 the improvement chain score and state queries, and 11
    ' QueryStringForExperimentIDAndColumnName. Success is passed to each call, so one failure
    ' marks the whole check as failed.
    Dim Success As Boolean = True

    Database_VerifyIndexWithCheck(Success, 1, Storage_TableName, connection, errorMessage, s_ExperimentID, s_State, s_UsageType, s_Score, s_ID)
    Database_VerifyIndexWithCheck(Success, 2, Storage_TableName, connection, errorMessage, s_ProjectDataTableID)
    Database_VerifyIndexWithCheck(Success, 3, Storage_TableName, connection, errorMessage, s_ScorePropagated, s_State)
    Database_VerifyIndexWithCheck(Success, 4, Storage_TableName, connection, errorMessage, s_State, s_UsageType, s_Score)
    Database_VerifyIndexWithCheck(Success, 5, Storage_TableName, connection, errorMessage, s_ProcessingListID)
    Database_VerifyIndexWithCheck(Success, 6, Storage_TableName, connection, errorMessage, s_SourceTaskID, s_SourceSubtaskNumber, s_ColumnName)
    Database_VerifyIndexWithCheck(Success, 7, Storage_TableName, connection, errorMessage, s_ImprovementChainColumnID, s_ImprovementChainState, s_ImprovementChainScore)
    Database_VerifyIndexWithCheck(Success, 8, Storage_TableName, connection, errorMessage, s_ImprovementChainColumnID, s_ImprovementChainState, s_ID)
    Database_VerifyIndexWithCheck(Success, 9, Storage_TableName, connection, errorMessage, s_ExperimentID, s_State, s_BaseTasksGenerated, s_UsageType, s_Score)

    Database_VerifyIndexWithCheck(Success, 10, Storage_TableName, connection, errorMessage, s_ExperimentID, s_UsageType, s_State, s_Score)
    Database_VerifyIndexWithCheck(Success, 11, Storage_TableName, connection, errorMessage, s_ExperimentID, s_ColumnName)

    Database_VerifyIndexWithCheck(Success, 12, Storage_TableName, connection, errorMessage, s_ExperimentID, s_State, s_RawInputPriority, s_UsageType, s_Score, s_ID)

    Database_VerifyIndexWithCheck(Success, 13, Storage_TableName, connection, errorMessage, s_NeuralContributionCount)

    Return Success

  End Function

  Protected Overrides Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, _
                                                                ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
    Dim Success As Boolean = True

    ' Links ExperimentID to the ID of the Experiments table, with Cascade and NoAction as the two
    ' relationship actions.
    Database_VerifyRelationshipWithCheck(Success, Storage_TableName, s_ExperimentID, "Experiments", s_ID, _
                                         connection, errorMessage, clsDPDatabaseAccess.RelationshipActionEnum.Cascade, clsDPDatabaseAccess.RelationshipActionEnum.NoAction)

    Return Success

  End Function

  Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

    ' Column types and the 255-character string widths here must match
    ' Storage_Write_ClassSpecific, which writes the three string fields with the same limit.
    Storage_VerifyColumn_String(success, connection, s_ColumnName, 255, errorMessage, tableChanged)
    Storage_VerifyColumn_String(success, connection, s_DisplayName, 255, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_UsageType, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_ValueType, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_ExperimentID, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_ProjectDataTableID, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_ProcessingListID, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged)
    Storage_VerifyColumn_Boolean(success, connection, s_BaseTasksGenerated, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_SourceTaskID, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_SourceSubtaskNumber, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_RawInputPriority, errorMessage, tableChanged)
    Storage_VerifyColumn_Double(success, connection, s_Score, errorMessage, tableChanged)
    Storage_VerifyColumn_String(success, connection, s_ScoreBasisString, 255, errorMessage, tableChanged)
    Storage_VerifyColumn_Boolean(success, connection, s_ScorePropagated, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_ProcessingDepth, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_NeuralContributionCount, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_BestNeuralContributionModelID, errorMessage, tableChanged)
    Storage_VerifyColumn_Double(success, connection, s_OverallPotential, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_ImprovementChainColumnID, errorMessage, tableChanged)
    Storage_VerifyColumn_Double(success, connection, s_ImprovementChainScore, errorMessage, tableChanged)
    Storage_VerifyColumn_Integer(success, connection, s_ImprovementChainState, errorMessage, tableChanged)
    Storage_VerifyColumn_Date(success, connection, s_LastScoreUpdateTime, errorMessage, tableChanged)

  End Sub

  Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
    '**** If any improvement chain elements are changed, then the ClearImprovementChain query must be amended

    Dim Success As Boolean = True

    ' Every field written here must also be read in Storage_Reload_ClassSpecific and declared in
    ' Storage_VerifyTable_ClassSpecific.
    dataWrapper.SetStringValue(s_ColumnName, m_ColumnName, 255)
    dataWrapper.SetStringValue(s_DisplayName, m_DisplayName, 255)
    dataWrapper.Value(s_UsageType) = m_UsageType
    dataWrapper.Value(s_ValueType) = m_ValueType
    dataWrapper.Value(s_ExperimentID) = m_ExperimentID
    dataWrapper.Value(s_ProjectDataTableID) = m_ProjectDataTableID
    dataWrapper.Value(s_ProcessingListID) = m_ProcessingListID
    dataWrapper.Value(s_State) = m_State
    dataWrapper.Value(s_BaseTasksGenerated) = m_BaseTasksGenerated
    dataWrapper.Value(s_SourceTaskID) = m_SourceTaskID
    dataWrapper.Value(s_SourceSubtaskNumber) = m_SourceSubtaskNumber
    dataWrapper.Value(s_RawInputPriority) = m_RawInputPriority
    dataWrapper.Value(s_Score) = m_Score
    dataWrapper.SetStringValue(s_ScoreBasisString, m_ScoreBasisString, 255)
    dataWrapper.Value(s_ScorePropagated) = m_ScorePropagated
    dataWrapper.Value(s_ProcessingDepth) = m_ProcessingDepth
    dataWrapper.Value(s_NeuralContributionCount) = m_NeuralContributionCount
    dataWrapper.Value(s_BestNeuralContributionModelID) = m_BestNeuralContributionModelID
    dataWrapper.Value(s_OverallPotential) = m_OverallPotential
    dataWrapper.Value(s_ImprovementChainColumnID) = m_ImprovementChainColumnID
    dataWrapper.Value(s_ImprovementChainScore) = m_ImprovementChainScore
    dataWrapper.Value(s_ImprovementChainState) = m_ImprovementChainState
    dataWrapper.Value(s_LastScoreUpdateTime) = m_LastScoreUpdateTime

    Return Success

  End Function

#End Region

#Region " Combo Columns - UI "

  Public Shared Function ComboColumnForImprovementChainState() As clsNDComboColumn

    ' Builds the UI choice list for chain state from the first NumberOfStates entries of
    ' ImprovementChainStateEnumColumnString, one entry per enum value.
    Dim ComboColumn As New clsNDComboColumn(s_ImprovementChainState, clsNDComboColumn.ValueTypeEnum.Value_Integer)
    Dim ImprovementChainState As ImprovementChainStateEnum

    For ImprovementChainState = 0 To ImprovementChainStateEnum.NumberOfStates - 1

      ComboColumn.AddComboValue(ImprovementChainState, ImprovementChainStateEnumColumnString(ImprovementChainState))

    Next

    Return ComboColumn

  End Function

  Public Shared Function ComboColumnForUsageType() As clsNDComboColumn

    ' Builds the usage choice list from values 0 to NumberOfUsages - 1, labelled from
    ' ColumnUsageTypeEnumString by index.
    Dim ComboColumn As New clsNDComboColumn(s_UsageType, clsNDComboColumn.ValueTypeEnum.Value_Integer)
    Dim UsageType As ColumnUsageTypeEnum

    For UsageType = 0 To ColumnUsageTypeEnum.NumberOfUsages - 1

      ComboColumn.AddComboValue(UsageType, ColumnUsageTypeEnumString(UsageType))

    Next

    Return ComboColumn

  End Function

  ''' <summary>
  ''' Delegates to the project column's value-type list, bound to this table's ValueType column.
  ''' </summary>
  Public Shared Function ComboColumnForValueType() As clsNDComboColumn
    'Combo column to choose the ValueType

    Return clsDPProjectColumn.ComboColumnForValueType(s_ValueType)


  End Function

  ''' <summary>
  ''' Delegates to the processing-priority list, bound to RawInputPriority; isReadOnly is passed
  ''' through unchanged.
  ''' </summary>
  Public Shared Function ComboColumnForRawInputPriority(Optional ByVal isReadOnly As Boolean = False) As clsNDComboColumn
    'Combo column to choose the RawInputPriority

    Return clsDPProcessingDefinitionParameter.ComboColumnForProcessingPriority(s_RawInputPriority, True, isReadOnly)

  End Function

#End Region

#Region " Query Strings "

  Public Shared Function QueryStringForAverageOfTopNeuralContributionCounts(ByVal experimentID As Integer, _
                                                                           ByVal numberOfColumns As Integer) As String

    ' Averages NeuralContributionCount over the experiment's rows whose count is among the top
    ' numberOfColumns counts. The outer filter matches values with IN, so ties bring in extra
    ' rows. Example: counts 9, 7, 7 and 7 with numberOfColumns 2 give the set {9, 7}, and all four
    ' rows are averaged to 7.5.
    Return "SELECT AVG(" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & _
           ") FROM ExperimentColumns WHERE " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
           " = " & experimentID & " AND " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & _
           " IN (SELECT TOP " & numberOfColumns & " " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & _
           " FROM ExperimentColumns WHERE " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
           " = " & experimentID & " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & _
           " DESC)"

  End Function

  Public Shared Function QueryStringForBestImprovementChainState(ByVal improvementColumnID As Integer, _
                                                                   Optional ByVal excludeColumnID As Integer = 0) As String
    Dim QueryString As String

    ' Finds the chain members marked BestVariation, optionally leaving out one column by ID.
    QueryString = "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementChainColumnID) & _
          " = " & improvementColumnID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementChainState) & _
          " = " & ImprovementChainStateEnum.BestVariation & ")"

    If excludeColumnID > 0 Then
      QueryString &= " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & _
          " <> " & excludeColumnID & ")"
    End If

    Return QueryString

  End Function

  Public Shared Function QueryStringForBestImprovementChainScore(ByVal improvementColumnID As Integer) As String
    Dim QueryString As String

    ' Orders the chain by its pre-penalty ImprovementChainScore and takes the top row, ignoring
    ' Duplicate and Unscored members.
    QueryString = "SELECT TOP 1 * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementChainColumnID) & _
          " = " & improvementColumnID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementChainState) & _
          " <> " & ImprovementChainStateEnum.DuplicateVariation & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementChainState) & _
          " <> " & ImprovementChainStateEnum.Unscored & ") ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementChainScore) & _
          " DESC"

    Return QueryString

  End Function

  Public Shared Function QueryStringForExperimentInputCount(ByVal experimentID As Integer, _
                                           Optional ByVal haveScoreOnly As Boolean = False) As String
    'Return the number of Input columns for this experiment that are used
    Dim QueryString As String

    ' Counts Input and PreprocessingOutput columns at ValuesAvailable or later, which includes
    ' GarbageCollected ones because that state is numerically higher. Optionally it counts only
    ' those with a positive score.
    QueryString = "SELECT Count(*) AS CountOfInputs FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
          " = " & experimentID & ") AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
          " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
          " = " & ColumnUsageTypeEnum.PreprocessingOutput & ")) AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
          " >= " & ColumnStateEnum.ValuesAvailable & ")"

    If haveScoreOnly = True Then
      QueryString &= " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " > 0)"
    End If

    Return QueryString

  End Function

  Public Shared Function QueryStringForExperimentID(ByVal experimentID As Integer) As String

    ' Every column of the experiment, in any state or usage.
    Return "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
           " = " & experimentID & ")"

  End Function

  Public Shared Function QueryStringForExperimentIDAndAvailable(ByVal experimentID As Integer, _
                   Optional ByVal usageType As ColumnUsageTypeEnum = Nothing, _
                   Optional ByVal minScore As Double = 0, _
                   Optional ByVal forceIncludedDepth As Integer = -1, _
                   Optional ByVal maxRecords As Integer = 0, _
                   Optional ByVal needBaseTasksOnTop As Boolean = False) As String
    'forceIncludedDepth adds all columns with depth less than or equal to the number from being affected by minScore
    '(which for example would allow the "top score", if present, from being included)
    'needBaseTasksOnTop causes the TOP some-number to start with those that have not had their base tasks generated
    Dim QueryString As String

    ' Builds the main candidate list: the experiment's columns from ValuesAvailable through
    ' MultiPassStatisticsAvailable whose raw input priority is not Unused. A usageType left at
    ' Nothing (Unset) applies no usage filter, and LookupOnly_InputOrPreprocessingOutput means
    ' Input or PreprocessingOutput.
    If maxRecords > 0 Then
      QueryString = "SELECT TOP " & maxRecords & " * FROM ExperimentColumns"
    Else
      QueryString = "SELECT * FROM ExperimentColumns"
    End If

    QueryString &= " WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
          " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
          " >= " & ColumnStateEnum.ValuesAvailable & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
          " < " & ColumnStateEnum.GarbageCollected & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawInputPriority) & _
          " <> " & clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused & ")"

    If usageType <> Nothing Then
      If usageType = ColumnUsageTypeEnum.LookupOnly_InputOrPreprocessingOutput Then
        QueryString &= " AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
         " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
         " = " & ColumnUsageTypeEnum.PreprocessingOutput & "))"
      Else
        QueryString &= " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
         " = " & usageType & ")"
      End If
    End If

    ' The minimum score is waived for columns at or below forceIncludedDepth and for Mandatory
    ' priority. Example: with minScore 40 and forceIncludedDepth 1, a depth-1 column scoring 10 is
    ' kept and a depth-2 column scoring 30 is dropped.
    If minScore > 0.0 Then
      QueryString &= " AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & _
           " >= " & g_DBAccess.DatabaseValue_Double(minScore) & ")"
      If forceIncludedDepth > -1 Then
        QueryString &= " OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingDepth) & _
             " <= " & forceIncludedDepth & ")"
      End If
      QueryString &= " OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawInputPriority) & _
             " = " & clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory & ")"
      QueryString &= ")"
    End If

    ' Sorting BaseTasksGenerated in ascending order puts columns still waiting for base tasks
    ' first. When maxRecords is set, score descending then orders the rows within each group.
    If needBaseTasksOnTop = True Then
      QueryString &= " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_BaseTasksGenerated)
    End If

    If maxRecords > 0 Then 'Take the top score
      If needBaseTasksOnTop = True Then
        QueryString &= ", "
      Else
        QueryString &= " ORDER BY "
      End If
      QueryString &= ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"
    End If

    Return QueryString

  End Function

  Public Shared Function QueryStringForScoreOfTopInputRequiringBaseTasks(ByVal experimentID As Integer) As String
    'This query is used to return the highest score for columns that still need their base tasks processes
    '..For ND
    Dim QueryString As String

    ' The highest score among the experiment's Input and PreprocessingOutput columns that still
    ' wait for base tasks.
    QueryString = "SELECT TOP 1 " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & _
          " FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
          " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
          " >= " & ColumnStateEnum.ValuesAvailable & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_BaseTasksGenerated) & _
          " = 0) AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
          " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
          " = " & ColumnUsageTypeEnum.PreprocessingOutput & ")) ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"

    Return QueryString

  End Function

  Public Shared Function QueryStringForExperimentIDAndColumnName(ByVal experimentID As Integer, _
                                                                 ByVal columnName As String) As String

    'Returns the query to select the column with a display name similar to the column name
    'Will return multiple columns if multiple columns have the same column name similar to the column name
    Dim QueryString As String

    ' An exact match on the stored column name, not the display name. Apostrophes are doubled, so
    ' a name like a'b appears in the SQL as 'a''b'.
    QueryString = "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
          " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ColumnName) & _
          " = '" & Replace(columnName, "'", "''") & "')"

    Return QueryString

  End Function

  Public Shared Function QueryStringForExperimentIDRequiringNeuralPotential(ByVal experimentID As Integer, _
                                                                            Optional ByVal maxRecords As Integer = 0, _
                                                                            Optional ByVal rawInputsOnly As Boolean = False) As String

    Dim QueryString As String

    ' Selects input-type columns with Score = 0, which UpdateScore_Input produces while neither a
    ' potential nor a contribution exists. rawInputsOnly limits the result to Input columns. Rows
    ' are ordered by ID, so maxRecords takes the lowest IDs first.
    If maxRecords > 0 Then
      QueryString = "SELECT TOP " & maxRecords & " * FROM ExperimentColumns"
    Else
      QueryString = "SELECT * FROM ExperimentColumns"
    End If

    QueryString &= " WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
          " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
          " >= " & ColumnStateEnum.ValuesAvailable & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawInputPriority) & _
          " <> " & clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused & ") AND "
    If rawInputsOnly = True Then
      QueryString &= "(" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
         " = " & ColumnUsageTypeEnum.Input & ")"
    Else
      QueryString &= "((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
         " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
         " = " & ColumnUsageTypeEnum.PreprocessingOutput & "))"
    End If
    QueryString &= " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " = 0)"
    QueryString &= " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID)

    Return QueryString

  End Function

  Public Shared Function QueryStringForRequiringNeuralPotential() As String

    Dim QueryString As String

    ' The same Score = 0 selection across all experiments, skipping experiments in the
    ' NeuralScoringDesiredOutput or Running state.
    QueryString = "SELECT * FROM (ExperimentColumns INNER JOIN Experiments ON " & _
              ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
              " = " & ConstructColumnNameForQuery("", "Experiments", s_ID) & _
              ") WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
              " >= " & ColumnStateEnum.ValuesAvailable & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & _
              " = 0) AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
              " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
              " = " & ColumnUsageTypeEnum.PreprocessingOutput & ")) AND (" & _
              ConstructColumnNameForQuery("", "Experiments", s_State) & _
              " <> " & clsDPExperiment.ExperimentStateEnum.NeuralScoringDesiredOutput & ") AND (" & _
              ConstructColumnNameForQuery("", "Experiments", s_State) & _
              " <> " & clsDPExperiment.ExperimentStateEnum.Running & ")"

    Return QueryString

  End Function

  Public Shared Function QueryStringForID(ByVal experimentColumnID As Integer) As String

    ' The single column with the given ID.
    Return _
        "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & _
          " = " & experimentColumnID & ")"

  End Function

  ''' <summary>
  ''' Unset, Ignored, Input and Desired columns for the experiment creation grid; the first argument
  ''' of each ConstructColumnNameForQuery call is the display alias.
  ''' </summary>
  Public Shared Function QueryStringForExperimentCreationDisplay(ByVal experimentID As Integer) As String

    'Return all the columns that are potentially useful as an input. Raw Inputs always have values and must be statistically rich
    Return "SELECT " & _
          ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
          ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, True) & _
          ConstructColumnNameForQuery("Usage", Storage_TableNameConst, s_UsageType, True) & _
          ConstructColumnNameForQuery("Type", Storage_TableNameConst, s_ValueType, True) & _
          ConstructColumnNameForQuery("Importance", Storage_TableNameConst, s_RawInputPriority, True) & _
          ConstructColumnNameForQuery("Preprocessing", Storage_TableNameConst, s_ProcessingListID, False) & _
          " FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
           " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
          " <= " & ColumnUsageTypeEnum.Desired & ")"

  End Function

  Public Shared Function QueryStringForExperimentBriefInputDisplay(ByVal experimentID As Integer, _
                                                 Optional ByVal includeID As Boolean = True, _
                                                 Optional ByVal includeFormatting As Boolean = True) As String

    Dim ScoreColumn As String

    'Returns the brief input list for the user for a project
    ScoreColumn = s_Score
    ' The top 20 scoring usable inputs; when formatting is requested, the score alias carries an
    ' "@F1" suffix.
    If includeFormatting = True Then
      ScoreColumn &= "@F1"
    End If

    Dim QueryString As String
    QueryString = "SELECT TOP 20 "
    If includeID = True Then
      QueryString &= ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True)
    End If
    QueryString &= ConstructColumnNameForQuery(ScoreColumn, Storage_TableNameConst, s_Score, True) & _
          ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName) & _
          " FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
          " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
          " >= " & ColumnStateEnum.ValuesAvailable & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawInputPriority) & _
          " <> " & clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused & ") AND ((" & _
          ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
          " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
          " = " & ColumnUsageTypeEnum.PreprocessingOutput & ")) ORDER BY " & _
          ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"

    Return QueryString

  End Function

  Public Shared Function QueryStringForExperimentFullInputDisplay(ByVal experimentID As Integer, _
                                                 Optional ByVal includeID As Boolean = True, _
                                                 Optional ByVal includeFormatting As Boolean = True) As String

    Dim ScoreColumn As String

    ScoreColumn = s_Score
    If includeFormatting = True Then
      ScoreColumn &= "@F3"
    End If

    Dim QueryString As String
    ' Up to 1000 inputs, showing chain state, base-task flag, contribution count and best model
    ' name. The LEFT JOIN keeps columns whose best model ID matches no model, and ND mode adds the
    ' score basis column.
    QueryString = "SELECT TOP 1000 "
    If includeID = True Then
      QueryString &= ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True)
    End If
    QueryString &= ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, True) & _
                   ConstructColumnNameForQuery(ScoreColumn, Storage_TableNameConst, s_Score, True) & _
                   ConstructColumnNameForQuery("Root Variation", Storage_TableNameConst, s_ImprovementChainState, True) & _
                   ConstructColumnNameForQuery("Base Tasks Generated", Storage_TableNameConst, s_BaseTasksGenerated, True) & _
                   ConstructColumnNameForQuery("Completed Models", Storage_TableNameConst, s_NeuralContributionCount, True) & _
                   ConstructColumnNameForQuery("Best Contribution", "Models", s_DisplayName, True)
    If modDPEngine.Engine_InNDMode() = True Then
      QueryString &= ConstructColumnNameForQuery("ND: Score Basis", Storage_TableNameConst, s_ScoreBasisString, True)
    End If
    QueryString &= ConstructColumnNameForQuery("Score Propagated", Storage_TableNameConst, s_ScorePropagated, False) & _
                   " FROM (ExperimentColumns LEFT JOIN Models ON " & _
                      ConstructColumnNameForQuery("", Storage_TableNameConst, s_BestNeuralContributionModelID) & _
                      " = " & ConstructColumnNameForQuery("", "Models", s_ID) & _
                      ") WHERE (" & _
                      ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
                      " = " & experimentID & _
                      ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
                      " >= " & ColumnStateEnum.ValuesAvailable & _
                      ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawInputPriority) & _
                      " <> " & clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused & _
                      ") AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
                      " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
                      " = " & ColumnUsageTypeEnum.PreprocessingOutput & _
                      ")) ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"

    Return QueryString

  End Function

  ''' <summary>
  ''' Garbage-collection candidates: PreprocessingOutput columns with finished multi-pass statistics
  ''' and a positive score, highest score first.
  ''' </summary>
  Public Shared Function QueryStringForExperimentGarbageCollection(ByVal experimentID As Integer) As String

    'Used to return a query to find the lowest-value inputs to be garbage collected
    '..There is no need to garbage collect a model's inputs if no new ones have been completed since it last completed.
    '..This value is asserted when TRUE on reference, so a reference won't cause it to be collected if it gets larger
    '..At the same time, a variation collection of the inputs would be too restrictive.
    Return "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
           " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
           " = " & ColumnStateEnum.MultiPassStatisticsAvailable & ") AND (" & _
           ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
           " = " & ColumnUsageTypeEnum.PreprocessingOutput & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & _
           " > 0) ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"


  End Function

  Public Shared Function QueryStringForExperimentTopInputs(ByVal experimentID As Integer, _
                                          Optional ByVal maxInputs As Integer = 0) As String

    Dim QueryString As String

    ' The experiment's usable inputs by score, optionally limited to maxInputs rows.
    QueryString = "SELECT "

    If maxInputs > 0 Then
      QueryString &= "TOP " & maxInputs & " "
    End If

    QueryString &= "* FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
                   " = " & experimentID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
                   " >= " & ColumnStateEnum.ValuesAvailable & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawInputPriority) & _
                   " <> " & clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused & ") AND ((" & _
                   ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
                   " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
                   " = " & ColumnUsageTypeEnum.PreprocessingOutput & ")) ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"

    Return QueryString


  End Function

  Public Shared Function QueryStringForNthHighestContributionCountForExperiment(ByVal experimentID As Integer, _
                                                                                ByVal numberOfColumns As Integer) As String

    ' Returns the numberOfColumns-th highest contribution count: the subquery takes the top counts
    ' in descending order, and the outer query returns the smallest of those values. Example:
    ' counts 10, 8, 8 and 5 with numberOfColumns 3 give {10, 8, 8} and the result 8.
    Return "SELECT TOP 1 " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & " FROM ExperimentColumns WHERE " & _
           ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & _
           " IN (SELECT TOP " & numberOfColumns & " " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & _
           " FROM ExperimentColumns WHERE " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
           " = " & experimentID & " ORDER BY " & _
           ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & " DESC) ORDER BY " & _
           ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount)

  End Function

  Public Shared Function QueryStringForProcessingListID(ByVal listID As Integer) As String

    ' Columns whose preprocessing tree is rooted at listID.
    Return "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingListID) & _
           " = " & listID & ")"

  End Function

  Public Shared Function QueryStringForProjectDataTableID(ByVal tableID As Integer) As String

    ' Columns built on the given project data table.
    Return _
        "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectDataTableID) & _
          " = " & tableID & ")"

  End Function

  Public Shared Function QueryStringForProjectInputCount(ByVal projectID As Integer) As String

    'Returns the count of completed inputs for this project
    Return "SELECT Count(*) AS CountOfInputs FROM ExperimentColumns INNER JOIN Experiments ON " & _
           ConstructColumnNameForQuery("", "Experiments", s_ID) & " = " & _
            ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " WHERE (" & _
           ConstructColumnNameForQuery("", "Experiments", "ProjectID") & _
           " = " & projectID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
           " >= " & ColumnStateEnum.ValuesAvailable & ") AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
           " = " & ColumnUsageTypeEnum.Input & ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
           " = " & ColumnUsageTypeEnum.PreprocessingOutput & "))"

  End Function

  Public Shared Function QueryStringForSamplesEvolution(ByVal experimentID As Integer, _
                                                        ByVal columnName As String, _
                                                        ByVal modelPartialIndex As Integer, _
                                                        Optional ByVal maxRecords As Integer = 0) As String

    Dim QueryString As String

    ' Neural output columns of this experiment with the given name whose source task ran for
    ' modelPartialIndex. Ordering by score is added only with maxRecords, so an unlimited call
    ' returns rows in no set order.
    If maxRecords > 0 Then
      QueryString = "SELECT TOP " & maxRecords & " *"
    Else
      QueryString = "SELECT *"
    End If

    QueryString &= " FROM (ExperimentColumns INNER JOIN Tasks ON " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID) & _
                   " = " & ConstructColumnNameForQuery("", "Tasks", s_ID) & ")"

    QueryString &= " WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
                   " = " & experimentID & ")" & _
                   " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
                   " >= " & ColumnStateEnum.ValuesAvailable & ")" & _
                   " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
                   " < " & ColumnStateEnum.GarbageCollected & ")" & _
                   " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
                   " = " & ColumnUsageTypeEnum.NeuralOutput & ")" & _
                   " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ColumnName) & _
                   " = '" & Replace(columnName, "'", "''") & "')" & _
                   " AND (" & ConstructColumnNameForQuery("", "Tasks", s_ExperimentID) & _
                   " = " & experimentID & ")" & _
                   " AND (" & ConstructColumnNameForQuery("", "Tasks", "ModelPartialIndex") & _
                   " = " & modelPartialIndex & ")"

    If maxRecords > 0 Then
      QueryString &= " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"
    End If

    Return QueryString

  End Function

  Public Shared Function QueryStringForScorePropagationNeeded() As String
    Dim QueryString As String

    ' Columns with values whose ScorePropagated flag is false, in experiments whose state is below
    ' IncorrectPartialState, highest score first.
    QueryString = "SELECT * FROM (ExperimentColumns INNER JOIN Experiments ON " & _
              ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
              " = " & ConstructColumnNameForQuery("", "Experiments", s_ID) & _
              ") WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ScorePropagated) & g_DBAccess.DatabaseValue_IsFalse & _
              ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & _
              " >= " & ColumnStateEnum.ValuesAvailable & ") AND (" & ConstructColumnNameForQuery("", "Experiments", s_State) & _
              " < " & clsDPExperiment.ExperimentStateEnum.IncorrectPartialState & ") ORDER BY " & _
              ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & " DESC"

    Return QueryString

  End Function

  Public Shared Function QueryStringForSourceTaskID(ByVal sourceTaskID As Integer, _
                                                    ByVal sourceSubtaskNumber As Integer, _
                                                    ByVal outputIndex As Integer) As String

    ' Task outputs are named "Output_" plus the index, so outputIndex 2 matches the column named
    ' Output_2 for that task and subtask.
    Return "SELECT * FROM ExperimentColumns WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID) & _
           " = " & sourceTaskID & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceSubtaskNumber) & _
           " = " & sourceSubtaskNumber & ") AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ColumnName) & _
           " = 'Output_" & outputIndex & "')"


  End Function

  Public Shared Function QueryStringForTopUnderusedInputForExperimentID(ByVal experimentID As Integer, _
                                                              Optional ByVal maxRecordsToInclude As Integer = 0) As String
    'This query returns the Experiment Columns with the highest "UseScore", which is an adjusted score based on whether this
    'column has been used from its last append reset to the point where it is asked to be included in a model
    'This value is calculated as score - (NeuralContributionCount*COUNT_MULTIPLIER)

    Dim QueryString As String

    ' Ranks Input and PreprocessingOutput columns by UseScore, which lowers the score by twice the
    ' contribution count. Example: a score of 60 with 5 contributions gives 50, so a column
    ' scoring 55 with one contribution (UseScore 53) ranks above it.
    QueryString = "SELECT "

    If maxRecordsToInclude > 0 Then
      QueryString &= "TOP " & maxRecordsToInclude
    End If

    QueryString &= " *,  (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_Score) & _
           "-(" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_NeuralContributionCount) & _
           " * " & USESCORE_COUNT_MULTIPLIER & ")) AS UseScore FROM ExperimentColumns" & _
           " WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & _
           " = " & experimentID & ")" & _
           " AND ((" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
           " = " & ColumnUsageTypeEnum.Input & ")" & _
           " OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType) & _
           " = " & ColumnUsageTypeEnum.PreprocessingOutput & "))" & _
           " ORDER BY UseScore DESC"

    Return QueryString

  End Function

#End Region

End Class
