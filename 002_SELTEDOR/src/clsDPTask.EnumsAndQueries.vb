' Defines clsDPTask's enums for task state, processing class, special case and evolution type, and
' shared functions that build SQL text against the Tasks table. Each query function joins column
' references from clsDPDatabaseAccess.ConstructColumnNameForQuery with the caller's values and
' returns the string without running it. Literal and date formatting come from g_DBAccess, which
' must be set before most of these functions are called. State filters compare enum numbers, so
' the order of TaskStateEnum members decides which tasks count as pending (below Completed) and
' which count as finished (Completed and after). Tasks form a tree through the source task ID
' column, and several of the queries walk that tree.
Partial Friend Class clsDPTask
    Inherits clsDPObject
    Implements System.IComparable(Of clsDPTask)

    ' Task states
    Public Enum TaskStateEnum
        ''' <summary>
        ''' Members take consecutive values from 0, so Unset is 0 and Completed is 7. The queries
        ''' write these integers into SQL and compare them with the stored state column, so
        ''' inserting or reordering members changes the meaning of rows already stored.
        ''' </summary>
        Unset
        Generated_FirstPass
        Paused_FirstPass
        Generated_SecondPass
        Paused_SecondPass
        ''' <summary>
        ''' These two members hold positions 5 and 6, which keeps Completed at 7. Both fall below
        ''' Completed, so every "&lt; Completed" query counts them as pending.
        ''' </summary>
        _Unused1_
        _Unused2_
        ''' <summary>
        ''' Completed is the boundary the queries use: pending queries take states less than it,
        ''' QueryStringForVariationCount with completedOnly takes it and every later state, and
        ''' QueryStringForUnevaluatedEvolvedParameterTasks excludes only this exact value.
        ''' </summary>
        Completed
        Failed
        Invalidated
        GarbageCollected
        ''' <summary>
        ''' This sentinel's value, 11, is the number of members declared before it. The aliases
        ''' below reuse earlier values and do not change it.
        ''' </summary>
        NumberOfStates
        ''' <summary>
        ''' Names the queries use for the states above; each takes the value of the state its
        ''' query means. Running and Scheduled_Run are the two passes whose work units may run
        ''' (not paused); Complete_FirstPass is where the second pass (the subtask combiner)
        ''' begins; RanSuccessfully is Completed; the states from NeverProcessTask (Failed) on are
        ''' never processed again; below Processing_Feedforward, the first retired position, lie
        ''' the pending states. Pausing swaps Processing with Paused_FirstPass and
        ''' TaskMaker_Processing with TaskMaker_Paused, the second pass and its paused state.
        ''' </summary>
        Processing = Generated_FirstPass
        TaskMaker_Processing = Generated_SecondPass
        TaskMaker_Paused = Paused_SecondPass
        Running = Generated_FirstPass
        Scheduled_Run = Generated_SecondPass
        Complete_FirstPass = Generated_SecondPass
        RanSuccessfully = Completed
        NeverProcessTask = Failed
        Processing_Feedforward = _Unused1_
    End Enum
    Public Enum ProcessingClassEnum
        Preprocessing
        ''' <summary>
        ''' The neuralOnly filter in QueryStringForPendingTasks matches only values 1 and 2, this
        ''' member and Neural_GreedySearch.
        ''' </summary>
        Neural_BackElimination
        Neural_GreedySearch
        ProjectProcessing
        ''' <summary>
        ''' NumberOfClasses equals 4, the number of members declared before it; the aliases below do
        ''' not change it.
        ''' </summary>
        NumberOfClasses
        ''' <summary>
        ''' Postprocessing is the last class a task can have (Database_GetProcessingClassCounts
        ''' counts from Preprocessing to it). NeuralTrained is the class that the highest-neural
        ''' work unit query excludes to keep the trained neural classes: Preprocessing.
        ''' </summary>
        Postprocessing = ProjectProcessing
        NeuralTrained = Preprocessing
    End Enum
    Public Enum SpecialCaseTypeEnum
        None
        ForceTryInputs
        Potential
        ''' <summary>
        ''' The plain pipeline run of the base model, which has no special case.
        ''' </summary>
        PipelineRun = None
    End Enum

    ' Types of evolution a task can be undergoing
    Public Enum EvolutionTypeEnum
        ''' <summary>
        ''' None (0) also means "no evolution-type filter" in QueryStringForVariationCount, so that
        ''' function cannot count variations whose type is exactly None.
        ''' </summary>
        None
        InputAddition
        InputReduction
        InputReplacement
        Parameters
        Topology
        SampleBased
        ''' <summary>
        ''' NumberOfTypes equals 7, the number of members declared before it.
        ''' </summary>
        NumberOfTypes
    End Enum

    ' Column names

    Public Shared Function QueryStringForHistoryDisplay(Optional ByVal projectID As Integer = Nothing, Optional ByVal experimentID As Integer = Nothing) As String


        Dim queryString As String

        ' The first column numbers rows by processing start time into [Order], so the number
        ' reflects start order whatever order the rows are later shown in. The trailing argument
        ' is True on each column that another column follows and False on the last one before
        ' FROM. Keep that pattern when adding or moving a column.
        queryString = "SELECT ROW_NUMBER() OVER (ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingStartTime) & ") AS [Order]," & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery(clsDPObject.s_ID, Storage_TableNameConst, clsDPObject.s_ID, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Task Name", Storage_TableNameConst, s_DisplayName, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Start Time", Storage_TableNameConst, s_ProcessingStartTime, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("End Time", Storage_TableNameConst, s_ProcessingEndTime, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Importance@F3", Storage_TableNameConst, s_Importance, True)

        ' In ND mode an extra importance-basis column goes before State, which shifts State and
        ' every later column one place right. Code that reads these columns by position sees two
        ' shapes.
        If Engine_InNDMode() Then
            queryString = queryString & clsDPDatabaseAccess.ConstructColumnNameForQuery("ND:Importance Basis", Storage_TableNameConst, s_ImportanceBasisString, True)
        End If

        queryString = queryString & clsDPDatabaseAccess.ConstructColumnNameForQuery("State", Storage_TableNameConst, s_TaskState, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Processing Class", Storage_TableNameConst, s_ProcessingClass, True) & _
            clsDPDatabaseAccess.ConstructColumnNameForQuery("Variations Created", Storage_TableNameConst, s_EvolutionTasksGenerated, False) & _
            " FROM Tasks"

        ' Optional Integer parameters default to Nothing, which is 0, so an ID counts as given
        ' when it is non-zero, negatives included. The experiment takes precedence: with
        ' experimentID 12 and projectID 5 only the experiment filter is applied, while with 0 and
        ' 5 the project filter is.
        If experimentID <> Nothing Then
            queryString = queryString & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")"
        ElseIf projectID <> Nothing Then
            queryString = queryString & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID, False) & " = " & projectID & ")"
        End If

        ' This start-time condition repeats the test above so that it joins with AND when a WHERE
        ' was already written and opens the clause otherwise; change both together. Rows whose
        ' start time is not after the fixed cut-off date built here are dropped from the history.
        queryString = queryString & If(experimentID <> Nothing OrElse projectID <> Nothing, " AND (", " WHERE (") & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingStartTime, False) & " > " & g_DBAccess.DatabaseValue_Date(New System.DateTime(1900, 1, 1), True) & ")"

        Return queryString

    End Function

    ''' <summary>
    ''' Picks one unfinished child (state 0 to 6) of the given source task: the one with the largest
    ''' raw importance. The result is empty when there is none, and ties fall to whatever order the
    ''' database returns.
    ''' </summary>
    Public Shared Function QueryStringForTaskWithHighestRawImportanceFromSourceTaskID(ByVal sourceTaskID As Integer) As String

        Dim queryString As String

        queryString = "SELECT TOP 1 * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " = " & sourceTaskID & ")" & _
           " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " < " & TaskStateEnum.Completed & ")" & _
           " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawImportance, False) & " DESC"

        Return queryString

    End Function

    ''' <summary>
    ''' Makes the same choice as the source-task version, but scoped to an experiment and a model
    ''' partial index instead of a parent.
    ''' </summary>
    Public Shared Function QueryStringForTaskWithHighestRawImportanceForExperimentPartialIndex(ByVal experimentID As Integer, ByVal modelPartialIndex As Integer) As String

        Dim queryString As String

        queryString = "SELECT TOP 1 * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" & _
           " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelPartialIndex, False) & " = " & modelPartialIndex & ")" & _
           " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " < " & TaskStateEnum.Completed & ")" & _
           " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_RawImportance, False) & " DESC"

        Return queryString

    End Function

    Public Shared Function QueryStringForID(ByVal id As Integer) As String

        Dim queryString As String

        queryString = "SELECT * FROM Tasks WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, clsDPObject.s_ID, False) & " = " & id

        Return queryString

    End Function

    ''' <summary>
    ''' Finds tasks flagged for an importance update, highest importance first. The join to
    ''' Experiments keeps only tasks whose experiment has State 4, and SELECT * over the join
    ''' returns the columns of both tables.
    ''' </summary>
    Public Shared Function QueryStringForImportanceUpdatePending() As String

        Dim queryString As String

        ' Without g_DBAccess the true-value and date literals cannot be formatted, so an empty
        ' string is returned. Callers must treat that as "no query".
        If g_DBAccess IsNot Nothing Then
            queryString = "SELECT * FROM (Tasks INNER JOIN Experiments ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Experiments", clsDPObject.s_ID, False) & ") WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImportanceUpdatePending, False) & g_DBAccess.DatabaseValue_IsTrue & ")"
            ' The cut-off is the time g_DBAccess.GetDatabaseTime reports, less 60 seconds. At a
            ' reported 12:00:00 only tasks last updated before 11:59:00 are returned, so a task
            ' updated within the last minute waits for a later pass.
            queryString = queryString & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastImportanceUpdateTime, False) & "<" & g_DBAccess.DatabaseValue_Date(g_DBAccess.GetDatabaseTime(Nothing, False).AddSeconds(-60.0), True) & ")"
            queryString = queryString & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Experiments", "State", False) & "=" & 4 & ")"
            queryString = queryString & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Importance, False) & " DESC"
        Else
            queryString = ""

        End If

        Return queryString

    End Function

    ''' <summary>
    ''' Counts every task in the experiment, in any state, under the column alias CountOfTaskID.
    ''' </summary>
    Public Shared Function QueryStringForNumberOfTasksForExperimentID(ByVal experimentID As Integer) As String

        Dim queryString As String

        queryString = "SELECT Count(Tasks.ID) AS CountOfTaskID FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")"

        Return queryString

    End Function

    ''' <summary>
    ''' Counts direct children only: rows whose source task ID equals taskID, in any experiment and
    ''' any state.
    ''' </summary>
    Public Shared Function QueryStringForNumberOfTasksForSourceTaskID(ByVal taskID As Integer) As String

        Dim queryString As String

        queryString = "SELECT Count(Tasks.ID) AS CountOfTaskID FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " = " & taskID & ")"

        Return queryString

    End Function

    ''' <summary>
    ''' Pending means a state below Completed, so unset, generated and paused tasks of both passes
    ''' are all included.
    ''' </summary>
    Public Shared Function QueryStringForPendingTasks(ByVal experimentID As Integer, Optional ByVal neuralOnly As Boolean = False) As String

        Dim queryString As String

        queryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" & _
           " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " < " & TaskStateEnum.Completed & ")"

        ' Select only neural tasks
        If neuralOnly Then
            ' The two equality tests sit inside one parenthesised OR so they cannot loosen the AND
            ' conditions before them. Preprocessing and ProjectProcessing tasks are left out.
            queryString = queryString & " AND ((" & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingClass, False) & " = " & ProcessingClassEnum.Neural_BackElimination & ")" & _
                " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProcessingClass, False) & " = " & ProcessingClassEnum.Neural_GreedySearch & "))"
        End If

        Return queryString

    End Function

    Public Shared Function QueryStringForProjectTaskWithSourceTaskID(ByVal sourceTaskID As Integer) As String

        Dim queryString As String

        ' A project-level task has no experiment, stored either as NULL or as 0, so both are
        ' accepted. The outer parentheses stop that OR from binding to the source-task condition.
        queryString = "SELECT * FROM Tasks WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " IS NULL)" & _
            " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = 0))" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & "=" & sourceTaskID & ")"

        Return queryString

    End Function

    Public Shared Function QueryStringForScoreOfTopTaskRequiringInitialEvolution(ByVal experimentID As Integer, ByVal partialModelIndex As Integer) As String

        Dim queryString As String

        ' Returns only the improvement output score of the best-scoring completed task in the
        ' experiment and partial index whose last complete evolution time still equals
        ' DateTime.FromOADate(0.0), the OLE Automation zero date. The match is exact, so any other
        ' stored time excludes the row, and an empty result means no such task.
        queryString = "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementOutputScore, False) & _
            " FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ModelPartialIndex, False) & " = " & partialModelIndex & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " = " & TaskStateEnum.Completed & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastCompleteEvolutionTime, False) & " = " & g_DBAccess.DatabaseValue_Date(System.DateTime.FromOADate(0.0), True) & ")" & _
            " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImprovementOutputScore, False) & " DESC"

        Return queryString

    End Function

    Public Shared Function QueryStringForScorePropagationNeeded() As String

        Dim queryString As String

        ' Scans every experiment for tasks whose score is not yet propagated or whose importance
        ' update is pending. Either flag alone selects a row, and no order is imposed.
        queryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ScorePropagated, False) & g_DBAccess.DatabaseValue_IsFalse & ")" & _
            " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImportanceUpdatePending, False) & g_DBAccess.DatabaseValue_IsTrue & ")"

        Return queryString

    End Function

    Public Shared Function QueryStringForSearchTreeBase(ByVal experimentID As Integer) As String

        Dim queryString As String

        ' Tree roots are the experiment's tasks whose source task ID is 0 or negative, most
        ' important first. QueryStringForSearchTreeChildren then fetches each level below a given
        ' parent in the same order.
        queryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" & _
              " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " <= 0)" & _
              " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Importance, False) & " DESC"

        Return queryString

    End Function

    Public Shared Function QueryStringForSearchTreeChildren(ByVal experimentID As Integer, ByVal sourceTaskID As Integer) As String

        Dim queryString As String

        ' Children must match the exact source ID and also belong to the same experiment, so a
        ' child filed under another experiment is missed here even though
        ' QueryStringForSourceTaskID would find it.
        queryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " = " & sourceTaskID & ")" & _
            " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Importance, False) & " DESC"

        Return queryString

    End Function

    Public Shared Function QueryStringForSourceTaskID(ByVal sourceTaskID As Integer) As String

        Dim queryString As String

        ' Unlike the search-tree queries, this one ignores the experiment and imposes no order.
        queryString = "SELECT * FROM Tasks WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " = " & sourceTaskID

        Return queryString

    End Function

    Public Shared Function QueryStringForSourceTaskIDForScorePropagation(ByVal sourceTaskID As Integer, ByVal lastScoreUpdateTime As Date) As String

        Dim queryString As String

        ' Returns children of the source that are not already pending an importance update and
        ' whose last importance update is strictly earlier than lastScoreUpdateTime. A child
        ' updated at exactly that time is skipped, and so is one already flagged.
        queryString = "SELECT * FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " = " & sourceTaskID & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ImportanceUpdatePending, False) & g_DBAccess.DatabaseValue_IsFalse & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastImportanceUpdateTime, False) & " < " & g_DBAccess.DatabaseValue_Date(lastScoreUpdateTime, True) & ")"

        Return queryString

    End Function

    Public Shared Function QueryStringForTaskVariationKey(ByVal key As String, ByVal experimentID As Integer, ByVal projectID As Integer) As String

        Dim queryString As String

        ' Quotes in the key are doubled so it stays one SQL literal: the key a'b is written as
        ' 'a''b'.
        queryString = "SELECT * FROM Tasks" & _
            " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskVariationKey, False) & " = '" & Replace(key, "'", "''") & "'"
        ' An experimentID of 0 is matched with IS NULL rather than = 0, so a row that stores 0 in
        ' the experiment column is not found here.
        If experimentID = 0 Then
            queryString = queryString & " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " IS NULL"
        Else
            queryString = queryString & " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID
        End If
        ' The project filter is added only for positive IDs; 0 or a negative value searches all
        ' projects.
        If projectID > 0 Then
            queryString = queryString & " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID, False) & " = " & projectID
        End If

        Return queryString

    End Function

    Public Shared Function QueryStringForTaskVariationKeyNoParameters(ByVal key As String, ByVal experimentID As Integer) As String

        Dim queryString As String

        ' The experiment is always compared with =, so an experimentID of 0 finds rows that store
        ' 0 but not rows that hold NULL.
        queryString = "SELECT * FROM Tasks" & _
            " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskVariationKeyNoParameters, False) & " = '" & Replace(key, "'", "''") & "'" & _
            " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID

        Return queryString

    End Function

    Public Shared Function QueryStringForUnevaluatedEvolvedParameterTasks(ByVal sourceTaskID As Integer, ByVal key As String) As String

        Dim queryString As String

        ' Selects tasks under the source that share the parameter-free key and whose state is
        ' anything but Completed. Failed, Invalidated and GarbageCollected rows are therefore
        ' included along with pending ones.
        queryString = "SELECT * FROM Tasks WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " = " & sourceTaskID & _
            " AND " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskVariationKeyNoParameters, False) & " = '" & Replace(key, "'", "''") & "'" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " <> " & clsDPTask.TaskStateEnum.Completed & ")"

        Return queryString

    End Function

    Public Shared Function QueryStringForVariationCount(ByVal experimentID As Integer, ByVal sourceTaskID As Integer, Optional ByVal completedOnly As Boolean = False, Optional ByVal evolutionType As EvolutionTypeEnum = EvolutionTypeEnum.None) As String

        Dim queryString As String

        ' Counts the variations of one source task within one experiment, in any state unless the
        ' optional filters below narrow the count.
        queryString = "SELECT COUNT(*) FROM Tasks WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ExperimentID, False) & " = " & experimentID & ")" & _
            " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_SourceTaskID, False) & " = " & sourceTaskID & ")"

        If completedOnly Then
            ' Finished here means Completed or any later state, so failed, invalidated and
            ' garbage-collected variations count too: variations in states 7, 8 and 10 give a
            ' count of 3.
            queryString = queryString & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_TaskState, False) & " >= " & clsDPTask.TaskStateEnum.Completed & ")"
        End If

        If evolutionType <> EvolutionTypeEnum.None Then
            ' The enum is written as its number, so Topology becomes 5.
            queryString = queryString & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_EvolutionType, False) & " = " & evolutionType & ")"
        End If

        Return queryString

    End Function

End Class
