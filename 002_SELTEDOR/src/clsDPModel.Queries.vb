' Defines how model records are stored and found in the database. The two protected overrides of
' clsDPObject cover the same 25 columns: one checks that the table has each column, and the other
' copies the model's fields into a row. The shared functions build a combo column for the model
' state and SQL text that picks the best model, score, statistic or count for one experiment. Most
' queries select full-experiment models with subtask number 0, and the statistic queries join each
' model to its statistics rows through the model ID. Every new stored field needs a matching entry
' in both overrides.
Option Strict On

Partial Class clsDPModel
    Inherits clsDPObject

    ''' <summary>
    ''' Checks the model table column by column, using one column helper per field. The same ByRef
    ''' success, errorMessage and tableChanged variables go through every call, so their final
    ''' values are whatever the helpers leave in them. No call checks success before the next one
    ''' runs, so every column is always attempted. The three text columns are declared 255 long, the
    ''' same limit used when they are written, so change both together.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        Storage_VerifyColumn_String(success, connection, s_DisplayName, 255, errorMessage, tableChanged, "")
        Storage_VerifyColumn_Integer(success, connection, s_ExperimentID, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_ProjectID, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_TaskID, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_SubtaskNumber, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_ModelScope, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_ModelType, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_PartialIndex, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_PromotionState, errorMessage, tableChanged)
        Storage_VerifyColumn_Date(success, connection, s_PromotionTime, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_NumberOfClasses, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_NumberOfOutputs, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_NumberOfWeights, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_TrainingEpochs, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_TrainingEpochOfBest, errorMessage, tableChanged)
        Storage_VerifyColumn_Integer(success, connection, s_TrainingSeconds, errorMessage, tableChanged)
        Storage_VerifyColumn_Date(success, connection, s_LastGarbageCollectionCheck, errorMessage, tableChanged)
        Storage_VerifyColumn_Double(success, connection, s_ExperimentScore, errorMessage, tableChanged)
        Storage_VerifyColumn_String(success, connection, s_ExperimentScoreBasisString, 255, errorMessage, tableChanged, "")
        Storage_VerifyColumn_Double(success, connection, s_ExperimentScoreProcessingSeconds, errorMessage, tableChanged)
        Storage_VerifyColumn_Double(success, connection, s_ProjectScore, errorMessage, tableChanged)
        Storage_VerifyColumn_String(success, connection, s_ProjectScoreBasisString, 255, errorMessage, tableChanged, "")
        Storage_VerifyColumn_Integer(success, connection, s_LocalModelNumber, errorMessage, tableChanged)
        Storage_VerifyColumn_Boolean(success, connection, s_IsBestExperimentScoreForPartialIndex, errorMessage, tableChanged)

    End Sub

    ''' <summary>
    ''' Fills the data set wrapper with this model's fields, one column for each column checked in
    ''' the verify method above. Nothing here sets result to False, so the function returns True on
    ''' every path that reaches its end.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Const METHOD_NAME As String = "Storage_Write_ClassSpecific"

        Dim result As Boolean = True

        ' Text fields go through SetStringValue, while numbers, dates, enums and the flag go
        ' through SetValue. A project model's experiment ID of 0 is stored as NULL.
        dataWrapper.SetStringValue(s_DisplayName, m_DisplayName, 255)
        dataWrapper.Value(s_ExperimentID, True) = m_ExperimentID
        dataWrapper.Value(s_ProjectID) = m_ProjectID
        dataWrapper.Value(s_SubtaskNumber) = m_SubtaskNumber
        dataWrapper.Value(s_TaskID) = m_TaskID
        dataWrapper.Value(s_ModelScope) = m_ModelScope
        dataWrapper.Value(s_ModelType) = m_ModelType
        dataWrapper.Value(s_State) = m_State
        dataWrapper.Value(s_PartialIndex) = m_PartialIndex
        dataWrapper.Value(s_PromotionState) = m_PromotionState
        ' Date values, both here and for the garbage-collection check below, are written straight
        ' through Value and not as strings.
        dataWrapper.Value(s_PromotionTime) = m_PromotionTime
        dataWrapper.Value(s_NumberOfClasses) = m_NumberOfClasses
        dataWrapper.Value(s_NumberOfOutputs) = m_NumberOfOutputs
        dataWrapper.Value(s_NumberOfWeights) = m_NumberOfWeights
        dataWrapper.Value(s_TrainingEpochs) = m_TrainingEpochs
        dataWrapper.Value(s_TrainingEpochOfBest) = m_TrainingEpochOfBest
        dataWrapper.Value(s_TrainingSeconds) = m_TrainingSeconds
        dataWrapper.Value(s_LastGarbageCollectionCheck) = m_LastGarbageCollectionCheck

        ' ExperimentScore is the column the ranking queries below sort on, so it decides which
        ' model counts as the best for an experiment.
        dataWrapper.Value(s_ExperimentScore) = m_ExperimentScore
        dataWrapper.SetStringValue(s_ExperimentScoreBasisString, m_ExperimentScoreBasisString, 255)
        dataWrapper.Value(s_ExperimentScoreProcessingSeconds) = m_ExperimentScoreProcessingSeconds
        dataWrapper.Value(s_ProjectScore) = m_ProjectScore
        dataWrapper.SetStringValue(s_ProjectScoreBasisString, m_ProjectScoreBasisString, 255)
        dataWrapper.Value(s_LocalModelNumber) = m_LocalModelNumber

        ' This flag is what QueryStringForBestPartialModelFlagForExperiment and
        ' QueryStringForBestRankedPartialModelsForExperiment filter on, so rows written without it
        ' set are not found by those queries.
        dataWrapper.Value(s_IsBestExperimentScoreForPartialIndex) = m_IsBestExperimentScoreForPartialIndex

        Return result

    End Function

    ''' <summary>
    ''' Builds an integer combo column bound to the State field, pairing each stored number with its
    ''' display text.
    ''' </summary>
    Public Shared Function ComboColumnForModelState() As clsNDComboColumn

        Dim result As clsNDComboColumn

        result = New clsNDComboColumn(s_State, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        ' The loop adds exactly six entries, values 0 through 5. A stored state outside that range
        ' gets no entry in the combo.
        For indexValue As Integer = 0 To 5
            result.AddComboValue(indexValue, ModelStateEnumString_Display(indexValue))
        Next indexValue

        Return result

    End Function

    ''' <summary>
    ''' Joins the model table to the statistics table where the model ID equals the statistics model
    ''' ID. It keeps rows for one experiment with subtask 0, the given data allocation set (Testing
    ''' by default) and full-experiment scope. Sorting the average area under the ROC curve in
    ''' descending order makes TOP 1 return the largest value. For experimentID 42 the WHERE clause
    ''' contains "= 42". If no row matches, the query returns no rows.
    ''' </summary>
    Public Shared Function QueryStringForBestAreaUnderROCCurveForExperiment(experimentID As Integer, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageAreaUnderROCCurve) & " FROM (" & Storage_TableNameConst & " INNER JOIN " & clsDPModelStatistics.Storage_TableNameConst & " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_ModelID) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_DataAllocationSet) & " = " & CInt(dataAllocationSet) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageAreaUnderROCCurve) & " DESC"

    End Function

    ''' <summary>
    ''' Uses the same join and filters as the ROC query, but sorts average correlation in descending
    ''' order, so TOP 1 gives the highest correlation among matching statistics rows.
    ''' </summary>
    Public Shared Function QueryStringForBestCorrelationForExperiment(experimentID As Integer, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageCorrelation) & " FROM (" & Storage_TableNameConst & " INNER JOIN " & clsDPModelStatistics.Storage_TableNameConst & " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_ModelID) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_DataAllocationSet) & " = " & CInt(dataAllocationSet) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageCorrelation) & " DESC"

    End Function

    ''' <summary>
    ''' Uses the same join and filters, but the ORDER BY has no DESC, so the sort is ascending. TOP
    ''' 1 therefore gives the smallest normalized mean absolute error, where lower is better. Adding
    ''' DESC would return the worst value.
    ''' </summary>
    Public Shared Function QueryStringForBestNMAEForExperiment(experimentID As Integer, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageNormalizedMeanAbsoluteError) & " FROM (" & Storage_TableNameConst & " INNER JOIN " & clsDPModelStatistics.Storage_TableNameConst & " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_ModelID) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_DataAllocationSet) & " = " & CInt(dataAllocationSet) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageNormalizedMeanAbsoluteError)

    End Function

    ''' <summary>
    ''' Like the NMAE query, this sorts ascending, so TOP 1 returns the lowest normalized root mean
    ''' squared error for the experiment's full-experiment models in the chosen set.
    ''' </summary>
    Public Shared Function QueryStringForBestNRMSEForExperiment(experimentID As Integer, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageNormalizedRootMeanSquaredError) & " FROM (" & Storage_TableNameConst & " INNER JOIN " & clsDPModelStatistics.Storage_TableNameConst & " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_ModelID) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_DataAllocationSet) & " = " & CInt(dataAllocationSet) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_AverageNormalizedRootMeanSquaredError)

    End Function

    ''' <summary>
    ''' Finds the flagged best row for one partial index without checking subtask or scope.
    ''' DatabaseValue_IsTrue is joined straight onto the column name with no operator between them,
    ''' so that string must hold its own comparison and leading space. There is no ORDER BY, so if
    ''' more than one row carries the flag for that index, which row TOP 1 returns is not fixed.
    ''' </summary>
    Public Shared Function QueryStringForBestPartialModelFlagForExperiment(experimentID As Integer, partialModelIndex As Integer) As String

        Return "SELECT TOP 1 * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex) & " = " & partialModelIndex & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsBestExperimentScoreForPartialIndex) & g_DBAccess.DatabaseValue_IsTrue & ")"

    End Function

    ''' <summary>
    ''' Ranks partial-scope models with subtask 0 for one experiment and partial index, leaving out
    ''' rows whose state equals Pending. ExperimentScore sorts in descending order, so TOP 1 is the
    ''' highest-scoring row that is not pending. All columns are returned.
    ''' </summary>
    Public Shared Function QueryStringForBestPartialModelScoreForExperiment(experimentID As Integer, partialModelIndex As Integer) As String

        Return "SELECT TOP 1 * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.Partial) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_PartialIndex) & " = " & partialModelIndex & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " <> " & CInt(clsDPModel.ModelStateEnum.Pending) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) & " DESC"

    End Function

    ''' <summary>
    ''' Returns every flagged row for the experiment, at most one per partial index when the flag is
    ''' set that way. The sort has no DESC, so the lowest ExperimentScore comes first, unlike the
    ''' TOP 1 ranking queries.
    ''' </summary>
    Public Shared Function QueryStringForBestRankedPartialModelsForExperiment(experimentID As Integer) As String

        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsBestExperimentScoreForPartialIndex) & g_DBAccess.DatabaseValue_IsTrue & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore)

    End Function

    ''' <summary>
    ''' Uses the same join as the other statistics queries, with the scope and allocation-set
    ''' filters in a different order, which does not change the result. PercentCorrect sorts in
    ''' descending order, so TOP 1 gives the highest percent correct.
    ''' </summary>
    Public Shared Function QueryStringForBestPercentCorrectForExperiment(experimentID As Integer, Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Testing) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_PercentCorrect) & " FROM (" & Storage_TableNameConst & " INNER JOIN " & clsDPModelStatistics.Storage_TableNameConst & " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_ModelID) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_DataAllocationSet) & " = " & CInt(dataAllocationSet) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPModelStatistics.Storage_TableNameConst, clsDPModelStatistics.s_PercentCorrect) & " DESC"

    End Function

    ''' <summary>
    ''' procClass only matters for the two neural processing classes. For those, the model table is
    ''' joined to the task table through the model's task ID, and rows are limited to that
    ''' processing class. Any other value, including the NumberOfClasses default, takes the simpler
    ''' query and ignores the task table. Both paths rank full-experiment models with subtask 0 by
    ''' ExperimentScore in descending order. With the join, SELECT * returns task columns along with
    ''' model columns.
    ''' </summary>
    Public Shared Function QueryStringForBestRankedModelForExperiment(experimentID As Integer, Optional procClass As clsDPTask.ProcessingClassEnum = clsDPTask.ProcessingClassEnum.NumberOfClasses) As String

        If (procClass = clsDPTask.ProcessingClassEnum.Neural_BackElimination) OrElse (procClass = clsDPTask.ProcessingClassEnum.Neural_GreedySearch) Then
            'get best ranked model for an experiment type that uses multiple tasks
            Return "SELECT TOP 1 * FROM (" & Storage_TableNameConst & " INNER JOIN " & clsDPTask.Storage_TableNameConst & " ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPTask.Storage_TableNameConst, clsDPTask.s_ID) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPTask.Storage_TableNameConst, clsDPTask.s_ProcessingClass) & " = " & CInt(procClass) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) & " DESC"
        Else
            'get best ranked model for an experiment that doesn't use multiple tasks
            Return "SELECT TOP 1 * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) & " DESC"
        End If

    End Function

    ''' <summary>
    ''' Uses the same filter and sort as the non-task branch of the best-ranked query but returns
    ''' only the model ID. Rows with equal scores have no tie-breaker, so separate calls to these
    ''' related queries may not land on the same row.
    ''' </summary>
    Public Shared Function QueryStringForBestRankedModelIDForExperiment(experimentID As Integer) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID) & " FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) & " DESC"

    End Function

    ''' <summary>
    ''' Uses the same selection and order as the ID query above, but returns the best-ranked model's
    ''' task ID.
    ''' </summary>
    Public Shared Function QueryStringForBestRankedModelTaskIDForExperiment(experimentID As Integer) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskID) & " FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) & " DESC"

    End Function

    ''' <summary>
    ''' Returns only the top ExperimentScore for the experiment's full-experiment models with
    ''' subtask 0, so the caller gets the best score without loading the whole row.
    ''' </summary>
    Public Shared Function QueryStringForBestScoreForExperiment(experimentID As Integer) As String

        Return "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) & " FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScore) & " DESC"

    End Function

    ''' <summary>
    ''' Counts full-experiment models with subtask 0 whose state is numerically greater than
    ''' Pending, so the result depends on the order of ModelStateEnum's values. The result column is
    ''' named CountOfModels.
    ''' </summary>
    Public Shared Function QueryStringForExperimentCount(experimentID As Integer, Optional ByVal sinceProcessingSeconds As Integer = 0) As String

        Dim result As String

        result = "SELECT Count(*) AS CountOfModels FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID) & " = " & experimentID & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " > " & CInt(ModelStateEnum.Pending) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SubtaskNumber) & " = 0) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelScope) & " = " & CInt(clsDPModel.ModelScopeEnum.FullExperiment) & ")"

        ' The extra filter is added only for a positive value. For example, 300 appends "AND (...
        ' > 300)" on ExperimentScoreProcessingSeconds. Zero or a negative value leaves the count
        ' unfiltered by time.
        If sinceProcessingSeconds > 0 Then result &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentScoreProcessingSeconds) & " > " & sinceProcessingSeconds & ")"

        Return result

    End Function

End Class
