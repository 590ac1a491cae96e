' Builds SQL SELECT strings over the model storage table and returns them as text; none of these
' functions opens a connection or reads data. Each function joins column references from
' clsDPDatabaseAccess.ConstructColumnNameForQuery with integer IDs and enum values inlined through
' CStr. Most queries share one filter: the given experiment, State above ModelStateEnum.Deleted,
' SubtaskNumber 0, and often ModelScope equal to EntireModel. Display queries join ModelStatistics
' on ModelID and keep only one DataAllocationSet, and some also join Tasks on TaskID.
Partial Friend Class clsDPModel
    Inherits clsDPObject

    ''' <summary>
    ''' Lists every live top-level model of an experiment with its score, processing seconds and
    ''' test statistics, in time order, so a caller can chart score against elapsed processing time.
    ''' </summary>
    Public Shared Function QueryStringForExperimentDisplay_BestOverTime( _
        ByVal experimentID As Integer, Optional ByVal minimumSeconds As Integer = 0, _
        Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing) As String

        Dim result As String

        ' The last Boolean is True on each select item that another item follows and False on the
        ' final one, and False in every WHERE or ORDER BY use. An empty first argument gives the
        ' column no display name; only ID gets one here, from s_ID.
        result = _
            "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayName, True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "PercentCorrect", True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "AverageAreaUnderROCCurve", True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "AverageCorrelation", True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "AverageNormalizedMeanSquaredError", True) & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "AverageNormalizedMeanAbsoluteError", False)

        ' No ModelScope filter is applied; scope is returned as a column, so entire and partial
        ' models both appear. State > Deleted relies on enum order: Deleted and any state numbered
        ' below it are dropped.
        result &= _
                " FROM (" & Storage_TableNameConst & " INNER JOIN ModelStatistics ON " & _
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & _
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "ModelID", False) & _
                ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
                ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
                ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0) AND (" & _
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "DataAllocationSet", False) & " = " & CStr(dataAllocationSet) & ")"

        ' A value of 0 or less adds no time filter; 30 keeps only rows whose processing seconds
        ' are 30 or more.
        If minimumSeconds > 0 Then result &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, False) & " >= " & CStr(minimumSeconds) & ")"

        ' Seconds ascend and score descends only among equal seconds. For example, (10s, 0.5),
        ' (10s, 0.8) and (20s, 0.6) come back as 0.8, 0.5, 0.6.
        result &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, False) & _
                              "," & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & " DESC"

        Return result

    End Function

    ''' <summary>
    ''' Returns at most one row, so a caller can test for existence: a live entire-model row with
    ''' partial index 0 whose task is a pipeline run with no source task.
    ''' </summary>
    Public Shared Function QueryStringForExperimentHasCompletedBaseModel(ByVal experimentID As Integer) As String

        ' SourceTaskID <= 0 accepts both 0 and negative values as having no source task.
        ' SpecialCaseType is compared to the PipelineRun enum number, so Tasks rows of other
        ' special cases never match.
        Return "SELECT TOP 1 * FROM (" & Storage_TableNameConst & " INNER JOIN Tasks ON " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & _
            ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0) AND (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex, False) & " = 0) AND (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "SourceTaskID", False) & " <= 0) AND (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", "SpecialCaseType", False) & " = " & CStr(clsDPTask.SpecialCaseTypeEnum.PipelineRun) & ")"

    End Function

    ''' <summary>
    ''' Same existence test as QueryStringForExperimentHasCompletedBaseModel but with no Tasks join,
    ''' so a live entire model with partial index 0 matches whatever task created it.
    ''' </summary>
    Public Shared Function QueryStringForExperimentHasFullModel(ByVal experimentID As Integer) As String
        Return "SELECT TOP 1 * FROM " & Storage_TableNameConst & _
            " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0) AND (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex, False) & " = 0)"

    End Function

    ''' <summary>
    ''' Returns only seconds and score for live entire models of one experiment, in the same
    ''' time-then-score order as QueryStringForExperimentDisplay_BestOverTime. It has no
    ''' ModelStatistics join, so no data allocation filter appears in the text.
    ''' </summary>
    Public Shared Function QueryStringForExperimentReport_BestOverTime(ByVal experimentID As Integer, _
        Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing, _
        Optional ByVal briefNames As Boolean = False) As String

        Dim result As String

        ' With briefNames the two columns get the display names Seconds and Score; otherwise the
        ' first argument is empty and no display names are given.
        If briefNames Then
            result = "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery("Seconds", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, True) & _
                     clsDPDatabaseAccess.ConstructColumnNameForQuery("Score", Storage_TableNameConst, s_ExperimentScore, False)
        Else
            result = "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, True) & _
                     clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False)
        End If

        result &= " FROM " & Storage_TableNameConst & _
                " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
                ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
                ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & _
                ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0)"

        result &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, False) & _
                              "," & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & " DESC"

        Return result

    End Function

    ''' <summary>
    ''' Returns up to the 20 highest-scoring live entire models of an experiment, with optional ID,
    ''' score and name.
    ''' </summary>
    Public Shared Function QueryStringForExperimentDisplay_Brief( _
        ByVal experimentID As Integer, _
        Optional ByVal includeID As Boolean = True, _
        Optional ByVal includeFormatting As Boolean = True) As String

        Dim scoreColumnName As String = "Score"
        ' The "@F1" suffix goes on the Score display name only when includeFormatting is True;
        ' other display queries here use "@F3" and "@P3" suffixes.
        If includeFormatting Then scoreColumnName = scoreColumnName & "@F1"

        ' TOP 20 applies after ORDER BY, so the result holds the 20 best scores, not 20 arbitrary
        ' rows.
        Dim result As String = _
            "SELECT TOP 20 "
        ' ID carries a True separator flag because Score and Name always follow it; leaving it out
        ' still leaves a valid list starting at Score.
        If includeID Then
            result &= clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True)
        End If
        result &= clsDPDatabaseAccess.ConstructColumnNameForQuery(scoreColumnName, Storage_TableNameConst, s_ExperimentScore, True) & _
                  clsDPDatabaseAccess.ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, False)

        ' Ties on score are broken by ascending ID, so equal-scoring models come back in a stable
        ' order.
        result &= _
            " FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0) AND (" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & _
            ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & " DESC, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)

        Return result

    End Function

    ''' <summary>
    ''' Builds the main experiment grid. The columns depend on project type and engine mode, and
    ''' partialModelIndex chooses entire models (0), the best model of each partial index (-1), or
    ''' all models of one partial index (any other value).
    ''' </summary>
    Public Shared Function QueryStringForExperimentDisplay( _
        ByVal experimentID As Integer, _
        ByVal forProjectType As clsDPProject.ProjectTypeEnum, _
        Optional ByVal partialModelIndex As Integer = 0, _
        Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing) As String

        Dim result As String

        result = "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
                             clsDPDatabaseAccess.ConstructColumnNameForQuery("Name", Storage_TableNameConst, s_DisplayName, True) & _
                             clsDPDatabaseAccess.ConstructColumnNameForQuery("Score@F3", Storage_TableNameConst, s_ExperimentScore, True)
        ' Only classification projects get the percent-correct, class-average and ROC columns;
        ' every project type gets the correlation and error columns that follow.
        If forProjectType = clsDPProject.ProjectTypeEnum.Classification Then
            result = result & _
                              clsDPDatabaseAccess.ConstructColumnNameForQuery("Percent Correct@P3", "ModelStatistics", "PercentCorrect", True) & _
                              clsDPDatabaseAccess.ConstructColumnNameForQuery("Avg. Class Correct@P3", "ModelStatistics", "AverageClassPercentCorrect", True) & _
                              clsDPDatabaseAccess.ConstructColumnNameForQuery("Avg. Area Under ROC@F3", "ModelStatistics", "AverageAreaUnderROCCurve", True)
        End If
        result = result & _
                         clsDPDatabaseAccess.ConstructColumnNameForQuery("Avg. Correlation@F3", "ModelStatistics", "AverageCorrelation", True) & _
                         clsDPDatabaseAccess.ConstructColumnNameForQuery("Avg. Normalized Root Mean Squared Error@F3", "ModelStatistics", "AverageNormalizedMeanSquaredError", True) & _
                         clsDPDatabaseAccess.ConstructColumnNameForQuery("Avg. Normalized Mean Absolute Error@F3", "ModelStatistics", "AverageNormalizedMeanAbsoluteError", True) & _
                         clsDPDatabaseAccess.ConstructColumnNameForQuery(s_State, Storage_TableNameConst, s_State, True)

        result = result & clsDPDatabaseAccess.ConstructColumnNameForQuery("Processing Class", "Tasks", "EvolutionClass", True)
        ' This column depends on engine mode when the string is built, so the same arguments can
        ' give different column lists.
        If modDPEngine.Engine_InNDMode() Then result = result & clsDPDatabaseAccess.ConstructColumnNameForQuery("ND: Score Basis", Storage_TableNameConst, s_ExperimentScoreBasisString, True)
        ' Variations Created is always the last select item, which is why it alone passes False
        ' and the optional ND column before it passes True.
        result = result & _
                         clsDPDatabaseAccess.ConstructColumnNameForQuery("Variations Created", "Tasks", "EvolutionTasksGenerated", False)

        ' Two inner joins: a model without a matching ModelStatistics row or Tasks row is dropped
        ' from the grid.
        result = result & " FROM (" & Storage_TableNameConst & " INNER JOIN ModelStatistics ON " & _
                              clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & _
                              clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "ModelID", False) & _
                          " INNER JOIN Tasks ON " & _
                              clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID, False) & " = " & _
                              clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Tasks", s_ID, False) & _
                          ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
                          ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
                          ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0)"

        ' 0 restricts to entire models. -1 takes partial models flagged as best for their partial
        ' index. Any other value, including other negative numbers, is treated as a literal
        ' partial index.
        If partialModelIndex = 0 Then
            result = result & " AND (" & _
                                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & ")"
        ElseIf partialModelIndex = -1 Then
            ' DatabaseValue_IsTrue is appended straight after the column name with no operator, so
            ' it must supply its own comparison text.
            result = result & " AND (" & _
                                 clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.PartialModel_SelectModels) & _
                               ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsBestExperimentScoreForPartialIndex, False) & g_DBAccess.DatabaseValue_IsTrue & ")"
        Else
            ' For example, partialModelIndex 3 keeps partial models whose PartialIndex is 3, each
            ' of which may be one of several candidates.
            result = result & " AND (" & _
                                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.PartialModel_SelectModels) & _
                              ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex, False) & " = " & CStr(partialModelIndex) & ")"
        End If

        ' The statistics table is filtered to one allocation set, Testing by default, so each
        ' model's columns come from that set alone.
        result &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ModelStatistics", "DataAllocationSet", False) & " = " & CStr(dataAllocationSet) & ")"

        ' For -1, rows group by partial index, best score first within each group. For example,
        ' indices 2, 1, 2 with scores 0.4, 0.7, 0.9 come back as (1, 0.7), (2, 0.9), (2, 0.4).
        If partialModelIndex = -1 Then
            result &= " ORDER BY " & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex, False) & ", " & _
                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & _
                                " DESC, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)
        Else
            result &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & " DESC, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)
        End If

        Return result

    End Function


    ''' <summary>
    ''' Selects full rows of an experiment's models that are Queued or Cancelling, limited to entire
    ''' models or to one partial index, best score first.
    ''' </summary>
    Public Shared Function QueryStringForExperimentGarbageCollection(ByVal experimentID As Integer, _
        Optional ByVal partialModelIndex As Integer = 0) As String

        ' The two State tests sit inside their own parentheses so the OR covers only state and the
        ' other AND conditions still apply to both.
        Dim result As String = _
           "SELECT * FROM " & Storage_TableNameConst & _
           " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
           ") AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ModelStateEnum.Queued) & _
             ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ModelStateEnum.Cancelling) & _
           ")) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0)"

        If partialModelIndex = 0 Then
            result = result & " AND (" & _
                                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & ")"
        Else
            ' Unlike QueryStringForExperimentDisplay, -1 gets no special meaning here; it is
            ' matched as PartialIndex = -1.
            result = result & " AND (" & _
                                 clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.PartialModel_SelectModels) & _
                              ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex, False) & " = " & CStr(partialModelIndex) & ")"
        End If

        result = result & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & " DESC, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)

        Return result

    End Function

    ''' <summary>
    ''' Applies no state, subtask or scope filter, so deleted models and subtask rows of the
    ''' experiment are also returned.
    ''' </summary>
    Public Shared Function QueryStringForExperimentID(ByVal experimentID As Integer) As String

        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & ")"

    End Function

    ''' <summary>
    ''' Without promotedOnly, returns the single best live entire model of the experiment. With it,
    ''' returns every such model whose PromotionState is above NotPromoted, best first.
    ''' </summary>
    Public Shared Function QueryStringForExperimentScore(ByVal experimentID As Integer, _
        Optional ByVal promotedOnly As Boolean = False) As String

        Dim result As String
        ' TOP 1 is dropped when promotedOnly is True, so the caller gets all promoted models
        ' rather than only the best one.
        If promotedOnly Then
            result = "SELECT * FROM " & Storage_TableNameConst
        Else
            result = "SELECT TOP 1 * FROM " & Storage_TableNameConst
        End If

        result = result & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
                            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
                            ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0) AND (" & _
                                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & ")"

        If promotedOnly Then
            result = result & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PromotionState, False) & " > " & CStr(PromotionStateEnum.NotPromoted) & ")"
        End If

        ' Descending score with ascending ID as tie-break means TOP 1 picks the lowest ID among
        ' models sharing the best score.
        result = result & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & " DESC, " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)

        Return result

    End Function

    ''' <summary>
    ''' Returns only the smallest processing-seconds value among live experiment models scoring at
    ''' least the threshold. With the default 0, any model with a score of 0 or more counts.
    ''' </summary>
    Public Shared Function QueryStringForTimeOfFirstModelAboveScore(ByVal experimentID As Integer, _
                Optional ByVal scoreThreshold As Double = 0) As String

        ' There is no ModelScope filter, so partial models can supply the earliest time. The
        ' threshold is formatted by g_DBAccess.DatabaseValue_Double rather than CStr, and no row
        ' comes back when no model reaches it.
        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, False) & _
               " FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & CStr(experimentID) & _
               ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
               ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0) AND (" & _
                   clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore, False) & " >= " & g_DBAccess.DatabaseValue_Double(scoreThreshold) & _
                                     ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds, False)

    End Function


    ''' <summary>
    ''' Looks a model up by its own ID with no state filter, so a deleted model is still returned.
    ''' </summary>
    Public Shared Function QueryStringForID(ByVal modelID As Integer) As String

        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & CStr(modelID) & ")"

    End Function

    ''' <summary>
    ''' Counts live entire top-level models across a whole project, not one experiment, in a single
    ''' column named CountOfModels.
    ''' </summary>
    Public Shared Function QueryStringForProjectCount(ByVal projectID As Integer) As String

        Return "SELECT Count(*) AS CountOfModels FROM " & Storage_TableNameConst & _
                " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID, False) & " = " & CStr(projectID) & _
                ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " > " & CStr(ModelStateEnum.Deleted) & _
                ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber, False) & " = 0) AND (" & _
                    clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope, False) & " = " & CStr(ModelScopeEnum.EntireModel) & ")"

    End Function

End Class
