' Defines the numeric codes stored for a model's state, type, scope, parent state and promotion,
' plus shared functions that build SQL text for reading the Models table, joined with Experiments
' and ModelStatistics where a query needs them. Each query function only assembles and returns a
' string; running it is left to the caller, and no state is carried between calls. Values are
' written straight into the text: integer parameters, enum members converted with CInt, and one
' date passed through g_DBAccess.DatabaseValue_Date. Both project display queries share one filter
' (promoted, past pending, subtask 0, experiment not switching data sets) and one ordering:
' project score, then experiment score, then ID.
Option Strict Off
Option Explicit On

Imports clsDPDatabaseAccess

Partial Friend Class clsDPModel
	Inherits clsDPObject

    '*************************************************************************
    'Class for model table objects.
    '*************************************************************************

    Public Enum ModelStateEnum
        ''' <summary>
        ''' The State column holds these numbers, and the queries compare them with &gt; and =, so
        ''' the order of the values matters. "&gt; ExperimentProcessingPending" admits every state
        ''' from 1 to 5, GarbageCollected and ProjectProcessingPaused included.
        ''' </summary>
        ExperimentProcessingPending = 0
        ExperimentProcessingCompleted = 1
        ProjectProcessingPending = 2
        ProjectProcessingCompleted = 3
        GarbageCollected = 4
        ProjectProcessingPaused = 5
        ''' <summary>
        ''' Equals the count of the states above, 0 through 5, so it has to move up if a state is
        ''' added before it.
        ''' </summary>
        NumberOfStates = 6
        ''' <summary>
        ''' Names the queries compare with. Pending is a model whose experiment processing has not
        ''' run. No state marks a model deleted: the queries keeping "State &gt; Deleted" mean the
        ''' processed models, as the other model queries write "&gt; ExperimentProcessingPending".
        ''' Completed is the end of experiment processing, so "&lt;&gt; Completed" keeps the models
        ''' still pending or in project processing. Garbage collection looks at the Queued and
        ''' Cancelling models: those whose experiment processing has ended.
        ''' </summary>
        Pending = ExperimentProcessingPending
        ''' <summary>
        ''' Each alias takes the value of the member it names, so Pending and Deleted are both 0,
        ''' and Completed, Queued and Cancelling are all 1. The column stores only the number, so a
        ''' value read back cannot tell these aliases apart.
        ''' </summary>
        Deleted = ExperimentProcessingPending
        Completed = ExperimentProcessingCompleted
        Queued = ExperimentProcessingCompleted
        Cancelling = ExperimentProcessingCompleted
    End Enum

    Public Enum ModelTypeEnum
        Unset = 0
        NeuralModel = 1
        CombinedSegments = 2
        CombinedPartialModels = 3
    End Enum

    ''' <summary>
    ''' The queries pick entire models with AllOutputs (2) and partial models with PartialOutputs
    ''' (1) together with a PartialIndex; a row left at Unset (0) matches neither.
    ''' </summary>
    Public Enum ModelScopeEnum
        Unset = 0
        PartialOutputs = 1
        AllOutputs = 2
        ''' <summary>
        ''' Names the queries use: a model of all outputs is the entire model of the full
        ''' experiment; a partial model holds a selection of the outputs.
        ''' </summary>
        EntireModel = AllOutputs
        ''' <summary>
        ''' These aliases are numerically equal to the member they name, so changing AllOutputs or
        ''' PartialOutputs changes them too.
        ''' </summary>
        FullExperiment = AllOutputs
        [Partial] = PartialOutputs
        PartialModel_SelectModels = PartialOutputs
    End Enum

    Public Enum ParentModelStateEnum
        NotAccessed = 0
        NoParentModel = 1
        Loaded = 2
    End Enum

    ''' <summary>
    ''' Queries test "&gt; NotPromoted" or "&lt;&gt; NotPromoted". With these values, both tests
    ''' admit AutoPromoted and ManuallyPromoted alike and exclude only 0.
    ''' </summary>
    Public Enum PromotionStateEnum
        NotPromoted = 0
        AutoPromoted = 1
        ManuallyPromoted = 2
    End Enum


#Region "Storage Table Properties"

#End Region

    'Fields used in queries
    '------------------------------------------------------------------
    'Brief overview query fields
    'Overview query fields

    Public Shared Function QueryStringForProjectDisplay_Brief(ByVal projectID As Integer) As String

        ' OVERVIEW_MODELS caps the rows returned. The last argument to ConstructColumnNameForQuery
        ' is True for every column except the final one in the list.
        QueryStringForProjectDisplay_Brief = "SELECT TOP " & OVERVIEW_MODELS &
          " " & ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) &
          ConstructColumnNameForQuery("Score@F1", Storage_TableNameConst, s_ProjectScore, True) &
          ConstructColumnNameForQuery("Experiment", _
            "Experiments", "Name", True) &
          ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, False)
        ' The join pairs each model with its experiment, so the Experiments name and state can be
        ' selected and filtered.
        QueryStringForProjectDisplay_Brief = _
          QueryStringForProjectDisplay_Brief & " FROM (Models INNER JOIN Experiments ON " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & ConstructColumnNameForQuery("", "Experiments", s_ID) & ")"

        ' The trailing ID sort breaks ties, so models with equal project and experiment scores
        ' always come back in the same order.
        QueryStringForProjectDisplay_Brief = _
          QueryStringForProjectDisplay_Brief & " WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID) & " = " & projectID & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_PromotionState) & " > " & CInt(PromotionStateEnum.NotPromoted) & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " > " & CInt(ModelStateEnum.ExperimentProcessingPending) & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0" & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(ModelScopeEnum.AllOutputs) & ")" &
          " AND (" & ConstructColumnNameForQuery("", "Experiments", s_State) & " <> " & clsDPExperiment.ExperimentStateEnum.SwitchingDataSet & ")" &
          " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectScore) &
          " DESC, " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) &
          " DESC, " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID)

    End Function

    ''' <summary>
    ''' partialModelIndex 0 selects entire models and any other value selects the partial model with
    ''' that index. dataAllocationSet picks which ModelStatistics rows supply the figures and
    ''' defaults to SetAside.
    ''' </summary>
    Public Shared Function QueryStringForProjectDisplay(ByVal projectID As Integer, ByVal forProjectType As clsDPProject.ProjectTypeEnum, Optional ByVal partialModelIndex As Integer = 0, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.SetAside) As String

        QueryStringForProjectDisplay = "SELECT " & ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) &
          ConstructColumnNameForQuery("Experiment", _
            "Experiments", "Name", True) &
          ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, True) &
          ConstructColumnNameForQuery("Score@F3", Storage_TableNameConst, s_ProjectScore, True)

        ' Percent correct and area under ROC are added only for classification projects; the
        ' remaining statistics columns follow for every project type.
        If forProjectType = clsDPProject.ProjectTypeEnum.Classification Then

            QueryStringForProjectDisplay &=
              ConstructColumnNameForQuery("Percent Correct@P3", "ModelStatistics", "PercentCorrect", True) &
              ConstructColumnNameForQuery("Avg. Area Under ROC@F3", "ModelStatistics", "AverageAreaUnderROCCurve", True)

        End If

        ' The normalized mean absolute error column passes Engine_InNDMode() as its last argument,
        ' so it is True exactly when the score basis column is appended after it.
        QueryStringForProjectDisplay &=
          ConstructColumnNameForQuery("Avg. Correlation@F3", "ModelStatistics", "AverageCorrelation", True) &
          ConstructColumnNameForQuery("Avg. Normalized Root Mean Squared Error@F3", "ModelStatistics", "AverageNormalizedMeanSquaredError", True) &
          ConstructColumnNameForQuery("Avg. Normalized Mean Absolute Error@F3", "ModelStatistics", "AverageNormalizedMeanAbsoluteError", Engine_InNDMode())
        If Engine_InNDMode() Then
            QueryStringForProjectDisplay &=
               ConstructColumnNameForQuery("ND:Score Basis", Storage_TableNameConst, s_ExperimentScoreBasisString, False)
        End If
        ' ModelStatistics may hold several rows per model. The DataAllocationSet condition added
        ' at the end keeps one set, so each model is listed once for that set.
        QueryStringForProjectDisplay = _
          QueryStringForProjectDisplay & " FROM (Models INNER JOIN ModelStatistics ON " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID) & " = " & ConstructColumnNameForQuery("", "ModelStatistics", "ModelID") & " INNER JOIN Experiments ON " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & ConstructColumnNameForQuery("", "Experiments", s_ID) & ")"

        QueryStringForProjectDisplay = _
          QueryStringForProjectDisplay & " WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID) & " = " & projectID & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_PromotionState) & " > " & CInt(PromotionStateEnum.NotPromoted) & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " > " & CInt(ModelStateEnum.ExperimentProcessingPending) & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0" & ")" &
          " AND (" & ConstructColumnNameForQuery("", "Experiments", s_State) & " <> " & clsDPExperiment.ExperimentStateEnum.SwitchingDataSet & ")"

        ' For example, partialModelIndex = 2 adds ModelScope = 1 AND PartialIndex = 2, while 0
        ' adds ModelScope = 2 with no index test.
        If partialModelIndex = 0 Then

            QueryStringForProjectDisplay = _
              QueryStringForProjectDisplay & " AND (" &
              ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(ModelScopeEnum.AllOutputs) & ")"

        Else

            QueryStringForProjectDisplay = _
              QueryStringForProjectDisplay & " AND (" &
              ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(ModelScopeEnum.PartialOutputs) & ")" &
              " AND (" &
              ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex) & " = " & partialModelIndex & ")"

        End If

        ' CInt writes the allocation set as its number, matching the other enum comparisons in the
        ' WHERE clause.
        QueryStringForProjectDisplay = _
          QueryStringForProjectDisplay & _
          " AND (" & ConstructColumnNameForQuery("", "ModelStatistics", "DataAllocationSet") & " = " & CInt(dataAllocationSet) & ")" &
          " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectScore) &
          " DESC, " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) &
          " DESC, " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID)


    End Function

    ''' <summary>
    ''' Selects promoted models whose experiment processing is complete (State = 1) and whose
    ''' experiment is not switching data sets. Among those, a model qualifies if its experiment has
    ''' failed or completed, or if its promotion time lies more than five minutes before
    ''' currentTime. A model promoted two minutes ago while its experiment still runs is not
    ''' returned yet; at seven minutes it is.
    ''' </summary>
    Public Shared Function QueryStringForProjectProcessingRequired(ByVal currentTime As Date) As String

        QueryStringForProjectProcessingRequired = _
          "SELECT * FROM (Models INNER JOIN Experiments ON " &
          ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & ConstructColumnNameForQuery("", "Experiments", s_ID) & ")" &
          " WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_PromotionState) & " <> " & CInt(PromotionStateEnum.NotPromoted) & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " = " & CInt(ModelStateEnum.ExperimentProcessingCompleted) & ")" &
          " AND (" & ConstructColumnNameForQuery("", "Experiments", s_State) & " <> " & clsDPExperiment.ExperimentStateEnum.SwitchingDataSet & ")" &
          " AND ((" & ConstructColumnNameForQuery("", "Experiments", s_State) & " = " & clsDPExperiment.ExperimentStateEnum.FailedToProcess &
          ") OR (" & ConstructColumnNameForQuery("", "Experiments", s_State) & " = " & clsDPExperiment.ExperimentStateEnum.ProcessingCompleted &
          ") OR (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_PromotionTime) & " < " & g_DBAccess.DatabaseValue_Date(currentTime.AddMinutes(-5), True) & "))"

    End Function

    ''' <summary>
    ''' Returns every model of the task, across all subtask numbers and scopes.
    ''' </summary>
    Public Shared Function QueryStringForTaskID(ByVal taskID As Integer) As String

        QueryStringForTaskID = "SELECT * FROM Models WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID) & " = " & taskID & ")"

    End Function

    ''' <summary>
    ''' Narrows the task query to a single subtask number; subtaskNumber 0 gives the rows the
    ''' project display queries also restrict to.
    ''' </summary>
    Public Shared Function QueryStringForTaskIDAndSubtaskNumber(ByVal taskID As Integer, ByVal subtaskNumber As Integer) As String

        QueryStringForTaskIDAndSubtaskNumber = "SELECT * FROM Models WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID) & " = " & taskID & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = " & subtaskNumber & ")"

    End Function

    ''' <summary>
    ''' Takes the highest experiment score among the experiment's subtask-0, all-outputs models and
    ''' returns only its task ID. An experiment with no such models yields no row.
    ''' </summary>
    Public Shared Function QueryStringForTaskIDOfBestScoreForExperiment(ByVal experimentID As Integer) As String

        QueryStringForTaskIDOfBestScoreForExperiment = "SELECT TOP 1 " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID) &
          " FROM Models WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0)" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(ModelScopeEnum.AllOutputs) & ")" &
          " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) &
          " DESC"

    End Function

    ''' <summary>
    ''' Uses the same filter and ordering as the task ID query above but returns the processing
    ''' seconds recorded for the top experiment score.
    ''' </summary>
    Public Shared Function QueryStringForTimeOfBestScoreForExperiment(ByVal experimentID As Integer) As String

        QueryStringForTimeOfBestScoreForExperiment = "SELECT TOP 1 " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds) &
          " FROM Models WHERE (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ")" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0)" &
          " AND (" & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(ModelScopeEnum.AllOutputs) & ")" &
          " ORDER BY " & ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) &
          " DESC"

    End Function

End Class
