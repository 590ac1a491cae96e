' Holds the experiment's notes, notification email, pending task-priority flag, preprocessing
' levels, processing list, run state and timing, with a routine that computes neural potentials
' one input column at a time. Every Set… function follows the same order: it requests the record
' lock with refresh, compares the new value to the field, assigns it, calls HandleChange, and
' releases the lock in Finally. It returns False if the lock fails, an exception occurs or
' HandleChange fails. Readers of processing-list and project data load those objects on demand and
' return fallback values (0, -1, "", "n/a" or an enum default) when loading fails. SetState
' maintains m_FirstProcessingTime, m_LastPauseStartTime and m_TotalPreviousPauseSeconds, and
' ProcessingSeconds reads them; Date.FromOADate(0) marks "unset" in all of them.
Imports System.Data.SqlClient
Imports System.Management
Imports PLUSManaged
Imports System.Web
Imports VB = Microsoft.VisualBasic
Imports System.Data.Odbc
Imports System.Reflection

Partial Friend Class clsDPExperiment
    Inherits clsDPObject

#Region " Properties "

    ''' <summary>
    ''' Returns True without saving when the value is unchanged, because blnRefreshRequired starts
    ''' as True and HandleChange is reached only on a real change.
    ''' </summary>
    Public Function SetNotes(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnRefreshRequired As Boolean = True

        ' The comparison below runs only after this lock-and-refresh request succeeds, so it uses
        ' the field values as that call leaves them.
        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_Notes Then
                    m_Notes = value
                    ' The field is already changed in memory before HandleChange runs, so a False
                    ' result here does not roll m_Notes back.
                    blnRefreshRequired = HandleChange(connection)
                End If
            Catch ex As Exception
                ' Exceptions are swallowed and reported only as False; Finally still releases the
                ' lock.
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        SetNotes = blnRefreshRequired
    End Function

    ' NOTIFICATION EMAIL
    Public ReadOnly Property NotificationEmail() As String
        Get
            Return m_NotificationEmail
        End Get
    End Property

    Public Function SetNotificationEmail(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnRefreshRequired As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_NotificationEmail Then
                    m_NotificationEmail = value
                    ' Same result as assigning HandleChange directly, because blnRefreshRequired
                    ' can only be True at this point.
                    If Not HandleChange(connection) Then blnRefreshRequired = False
                End If
            Catch ex As Exception
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        SetNotificationEmail = blnRefreshRequired
    End Function

    ' NUMBER OF RAW INPUTS
    Public Function NumberOfRawInputs(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim colColumns As List(Of clsDPExperimentColumn)

        ' Zero doubles as "not yet counted", so an experiment with no input columns, or a Nothing
        ' result from Columns, queries again on every call. Once a non-zero count is cached it is
        ' never recounted here.
        If m_NumberOfRawInputs = 0 Then
            ' Get the inputs.
            colColumns = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Input, 0, 0, 0, connection, False, False)

            If Not colColumns Is Nothing Then
                m_NumberOfRawInputs = colColumns.Count
            End If
        End If

        Return m_NumberOfRawInputs
    End Function

    ' NUMBER OF PARTIAL MODELS
    Public ReadOnly Property NumberOfPartialModels(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim colDesireds As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired, 0, 0, 0, connection, False, False)

            ' A single desired column is not counted as partial models. One desired gives 0, three
            ' desireds give 3, and a failed load gives 0.
            If colDesireds IsNot Nothing AndAlso colDesireds.Count > 1 Then
                Return colDesireds.Count
            Else
                Return 0
            End If
        End Get
    End Property

    ' PENDING TASK PRIORITY UPDATE
    Public ReadOnly Property PendingTaskPriorityUpdate() As PendingTaskPriorityUpdateEnum
        Get
            Return m_PendingTaskPriorityUpdate
        End Get
    End Property

    Public Function ClearPendingTaskPriorityUpdate(ByVal fromValue As PendingTaskPriorityUpdateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferSave As Boolean = False) As Boolean
        Dim blnRefreshRequired As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                ' None clears nothing, and NeuralOnly cannot clear a pending AllTasks. Any other
                ' fromValue resets the flag to None even if it differs from the current value.
                ' Example: pending AllTasks with fromValue AllTasks clears it, but pending
                ' AllTasks with fromValue NeuralOnly leaves it set and still returns True.
                If fromValue <> PendingTaskPriorityUpdateEnum.None AndAlso Not (fromValue = PendingTaskPriorityUpdateEnum.NeuralOnly AndAlso m_PendingTaskPriorityUpdate = PendingTaskPriorityUpdateEnum.AllTasks) Then
                    m_PendingTaskPriorityUpdate = PendingTaskPriorityUpdateEnum.None
                    ' With deferSave the field is changed but not persisted, and the function
                    ' returns True; the caller must trigger HandleChange later.
                    If Not deferSave Then blnRefreshRequired = HandleChange(connection)
                End If
            Catch ex As Exception
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        ClearPendingTaskPriorityUpdate = blnRefreshRequired
    End Function

    Public Function RequestPendingTaskPriorityUpdate(ByVal value As PendingTaskPriorityUpdateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferSave As Boolean = False) As Boolean
        Dim blnRefreshRequired As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                ' Requests can only raise the pending level. None is rejected
                ' (ClearPendingTaskPriorityUpdate is the way to lower it), and NeuralOnly is
                ' ignored while AllTasks is pending. Example: pending NeuralOnly plus a request
                ' for AllTasks stores AllTasks; pending AllTasks plus a request for NeuralOnly
                ' changes nothing and returns True.
                If value <> m_PendingTaskPriorityUpdate AndAlso value <> PendingTaskPriorityUpdateEnum.None AndAlso Not (value = PendingTaskPriorityUpdateEnum.NeuralOnly AndAlso m_PendingTaskPriorityUpdate = PendingTaskPriorityUpdateEnum.AllTasks) Then
                    m_PendingTaskPriorityUpdate = value
                    If Not deferSave Then blnRefreshRequired = HandleChange(connection)
                End If
            Catch ex As Exception
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        RequestPendingTaskPriorityUpdate = blnRefreshRequired
    End Function

    ' PREPROCESSING AVAILABLE COUNT
    Public ReadOnly Property PreprocessingAvailableCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            ' You call this function whether or not you've defined preprocessing steps.

            If m_ProcessingListID = 0 Then
                ' No preprocessing steps defined. No error, just 0.
                Return 0
            End If

            ' -1 separates a failed load from the 0 meaning that no list is defined.
            If Not Storage_LoadProcessingList(False, connection) Then
                Return -1
            End If

            ' Returns the list's unfiltered count, unlike PreprocessingCount, which filters by
            ' level and conditions.
            Return m_ProcessingList.PreprocessingCount(connection)

        End Get
    End Property

    ' PREPROCESSING COUNT
    Public ReadOnly Property PreprocessingCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            ' You call this function only if you've defined preprocessing steps.

            If m_ProcessingListID = 0 Then
                ' No preprocessing steps defined. No error, just 0.
                Return 0
            End If

            If Not Storage_LoadProcessingList(False, connection) Then
                Return -1
            End If

            ' m_ConditionInformation must be refreshed before filtering, because
            ' FilteredPreprocessingCount reads it; if the refresh fails, -1 is returned.
            If Not UpdateConditionInformation(True, connection) Then
                Return -1
            End If

            ' The count is narrowed by both the preprocessing and temporal levels, so changing
            ' either setter can change this result for the same list.
            Return m_ProcessingList.FilteredPreprocessingCount(m_PreprocessingLevel, m_TemporalProcessingLevel, m_ConditionInformation, connection)

        End Get
    End Property

    ' PREPROCESSING COUNT STRING SUFFIX
    Public ReadOnly Property PreprocessingCountString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' You call this function only if you've defined preprocessing steps.

            If m_ProcessingListID = 0 Then
                ' No preprocessing steps defined. No error, just return empty string.
                Return ""
            End If

            ' A failed load returns the same "" as having no list, so callers cannot tell the two
            ' cases apart.
            If Not Storage_LoadProcessingList(False, connection) Then
                Return ""
            End If

            ' The processing list tracks the preprocessing counts.
            Return m_ProcessingList.PreprocessingCountString(connection)

        End Get
    End Property

    ' PREPROCESSING LEVEL
    Public ReadOnly Property PreprocessingLevel() As PreprocessingLevelEnum
        Get
            Return m_PreprocessingLevel
        End Get
    End Property

    Public Function SetPreprocessingLevel(ByVal value As PreprocessingLevelEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnRefreshRequired As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_PreprocessingLevel Then
                    m_PreprocessingLevel = value
                    blnRefreshRequired = HandleChange(connection)
                End If
            Catch ex As Exception
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        SetPreprocessingLevel = blnRefreshRequired
    End Function

    ' PROCESSING DESCRIPTION
    Public ReadOnly Property ProcessingDescription(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' ID 0 means no list. This empty result feeds Report_Description.
            If m_ProcessingListID = 0 Then
                Return ""
            End If

            If Not Storage_LoadProcessingList(False, connection) Then
                Return ""
            End If

            Return m_ProcessingList.Description(connection)
        End Get
    End Property

    ' PROCESSING LIST ID is something that callers need to be able to figure out.
    Public ReadOnly Property ProcessingListID() As Integer
        Get
            Return m_ProcessingListID
        End Get
    End Property

    ''' <summary>
    ''' Returns True without saving when the ID is unchanged.
    ''' </summary>
    Public Function SetProcessingListID(ByVal id As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnRefreshRequired As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If id <> m_ProcessingListID Then
                    m_ProcessingListID = id
                    ' Drops the list object loaded for the previous ID so readers do not go on
                    ' using it after the ID changes.
                    m_ProcessingList = Nothing
                    blnRefreshRequired = HandleChange(connection)
                End If
            Catch ex As Exception
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        SetProcessingListID = blnRefreshRequired
    End Function

    Public ReadOnly Property ProcessingListRequiresUpdate(Optional ByVal forceReload As Boolean = False, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            ' Unlike the other readers, which test only for 0, this one treats any non-positive ID
            ' as "no list". A failed load also returns False, the same answer as "no update
            ' needed".
            If m_ProcessingListID <= 0 Then Return False
            If Not Storage_LoadProcessingList(forceReload, connection) Then Return False
            Return m_ProcessingList.RequiresUpdate
        End Get
    End Property

    ' PROCESSING SECONDS
    Public ReadOnly Property ProcessingSeconds(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            ' With no first processing time recorded, the experiment has never entered Processing,
            ' so it has run 0 seconds.
            If m_FirstProcessingTime = Date.FromOADate(0) Then Return 0
            ' Elapsed database time since first processing, minus pauses already closed out by
            ' SetState. Both ends use database time, so the result does not depend on the local
            ' clock.
            Dim retval As Double = g_DBAccess.GetDatabaseTime(connection, False).Subtract(m_FirstProcessingTime).TotalSeconds - m_TotalPreviousPauseSeconds
            ' A pause that is still open has not yet been added to m_TotalPreviousPauseSeconds, so
            ' it is subtracted here. Example: started 1000 s ago, 200 s of earlier pauses, and
            ' stopped 100 s ago gives 1000 - 200 - 100 = 700.
            If IsStopped AndAlso m_LastPauseStartTime <> Date.FromOADate(0) Then retval -= g_DBAccess.GetDatabaseTime(connection, False).Subtract(m_LastPauseStartTime).TotalSeconds
            Return retval
        End Get
    End Property

    ' PROJECT DATA ALLOCATION TYPE
    Public ReadOnly Property ProjectDataAllocationType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation.AllocationTypeEnum
        Get
            If Not Storage_LoadProject(False, connection) Then
                ' If the project cannot be loaded, Standard is returned rather than an error
                ' value.
                Return clsDPDataAllocation.AllocationTypeEnum.Standard
            End If

            ' Passes Nothing instead of the caller's connection to DataAllocation.
            Return m_Project.DataAllocation(Nothing).AllocationType
        End Get
    End Property

    ' PROJECT ID
    Public ReadOnly Property ProjectID() As Integer
        Get
            Return m_ProjectID
        End Get
    End Property

    ' PROJECT NAME 
    ' This string will be "n/a" if we cannot load.
    Public ReadOnly Property ProjectName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Not Storage_LoadProject(False, connection) Then
                Return "n/a"
            End If

            Return m_Project.Name
        End Get
    End Property

    ' PROJECT TYPE (FUNCTION APPROXIMATION OR PATTERN RECOGNITION)
    Public ReadOnly Property ProjectType(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProject.ProjectTypeEnum
        Get
            If Not Storage_LoadProject(False, connection) Then
                ' If the project cannot be loaded, FunctionApproximation is reported.
                Return clsDPProject.ProjectTypeEnum.FunctionApproximation
            End If

            Return m_Project.ProjectType
        End Get
    End Property

    ' KNOWLEDGE REPORT METHODS
    ' REPORT DESCRIPTION
    Public ReadOnly Property Report_Description(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' When no processing list exists, ProcessingDescription is "", and the sentence ends
            ' directly after "searching".
            Return "This experiment is searching " & ProcessingDescription(connection) & "."
        End Get
    End Property

    ' TASK-ORIENTED ROUTINES
    ' SCORE OF TOP INPUT REQUIRING BASE TASKS
    Public ReadOnly Property ScoreOfTopInputRequiringBaseTasks(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            ' The query result (0 if none, 60 s timeout) is lowered by 0.0000001. A top score of
            ' 0.85 is returned as 0.8499999, and the default 0 becomes -0.0000001.
            Return g_DBAccess.GetSingleValueAsDouble(clsDPExperimentColumn.QueryStringForScoreOfTopInputRequiringBaseTasks(ID), _
                                                     connection, 0, 60, True, "ScoreOfTopInputRequiringBaseTasks", False, False, "") - 0.0000001
        End Get
    End Property

    ' STATE
    Public ReadOnly Property State() As ExperimentStateEnum
        Get
            Return m_State
        End Get
    End Property

    ''' <summary>
    ''' The default overridePauseStartTime equals Date.FromOADate(0), so passing that date behaves
    ''' the same as passing nothing, and the pause start comes from database time.
    ''' </summary>
    Public Function SetState(ByVal value As ExperimentStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferHandleChange As Boolean = False, Optional ByVal overridePauseStartTime As DateTime = #12/30/1899#) As Boolean
        Dim blnRefreshRequired As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                ' Want to try something here to make sure we don't have any experiments inadvertently resuming when they should
                ' not be resuming.
                If m_State = ExperimentStateEnum.Deleted Then
                    ' Deleted is final here. A request for any other state leaves m_State
                    ' unchanged and returns False, and a repeated Deleted returns True; Exit Try
                    ' still runs Finally, so the lock is released.
                    blnRefreshRequired = (value = ExperimentStateEnum.Deleted)
                    Exit Try
                End If

                If value <> m_State Then

                    ' IsStopped is checked against the old state before the assignment, so leaving
                    ' a paused state closes the open pause. Example: paused 30 s ago adds 30 to
                    ' the total and resets the pause start.
                    If IsStopped Then
                        If m_LastPauseStartTime <> Date.FromOADate(0) Then
                            m_TotalPreviousPauseSeconds += g_DBAccess.GetDatabaseTime(connection, False).Subtract(m_LastPauseStartTime).TotalSeconds
                        End If
                        m_LastPauseStartTime = Date.FromOADate(0)
                    End If

                    ' Each move out of Halted raises the halt trigger level by one step, stopping
                    ' at Delayed. This relies on the enum values being ordered from weak to strong.
                    If m_State = ExperimentStateEnum.Halted AndAlso m_HaltExperimentTriggerLevel < TriggerLevelEnum.Delayed Then
                        m_HaltExperimentTriggerLevel += 1
                    End If

                    ' Everything after this line sees the new state, including the IsStopped test
                    ' below.
                    m_State = value

                    If value = ExperimentStateEnum.Processing Then
                        m_FailCount = 0
                        ' The first processing time is set only once, so later resumes keep the
                        ' original start and ProcessingSeconds keeps measuring from it.
                        If m_FirstProcessingTime = Date.FromOADate(0) Then m_FirstProcessingTime = g_DBAccess.GetDatabaseTime(connection, False)
                    ElseIf value = ExperimentStateEnum.Deleted Then
                        ' On deletion, the result of UnpromoteAllModels becomes the return value,
                        ' though a failing HandleChange below can still turn it to False.
                        blnRefreshRequired = UnpromoteAllModels(connection)
                    ElseIf IsStopped Then
                        ' Everything else is a pause.
                        If overridePauseStartTime = #12/30/1899# Then
                            ' A new pause starts now in database time unless the caller supplied
                            ' another start time.
                            m_LastPauseStartTime = g_DBAccess.GetDatabaseTime(connection, False)
                        Else
                            m_LastPauseStartTime = overridePauseStartTime
                        End If
                    End If

                    ' deferHandleChange leaves every field change above in memory only; the caller
                    ' is responsible for persisting it.
                    If Not deferHandleChange Then If Not HandleChange(connection) Then blnRefreshRequired = False
                End If

            Catch ex As Exception
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        SetState = blnRefreshRequired
    End Function

    ' TEMPORAL PROCESSING LEVEL
    Public ReadOnly Property TemporalProcessingLevel() As TemporalProcessingLevelEnum
        Get
            Return m_TemporalProcessingLevel
        End Get
    End Property

    ''' <summary>
    ''' Same lock, compare, assign and HandleChange pattern as SetPreprocessingLevel; both levels
    ''' feed the filter in PreprocessingCount.
    ''' </summary>
    Public Function SetTemporalProcessingLevel(ByVal value As TemporalProcessingLevelEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnRefreshRequired As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_TemporalProcessingLevel Then
                    m_TemporalProcessingLevel = value
                    blnRefreshRequired = HandleChange(connection)
                End If
            Catch ex As Exception
                blnRefreshRequired = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnRefreshRequired = False
        End If

        SetTemporalProcessingLevel = blnRefreshRequired
    End Function

    ' TIME OF BEST IN SECONDS
    ' Returns the time in seconds at which the best score was achieved.
    Public Function TimeOfBestInSeconds(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim m__QueryString As String
        ' -1 is returned when no query is built, g_DBAccess is missing, or the query returns
        ' nothing (its default is -1).
        Dim retval As Integer = -1

        ' Preliminaries.
        m__QueryString = clsDPModel.QueryStringForTimeOfBestScoreForExperiment(m_ID)
        ' Leaves before touching the database when no query string is produced.
        If m__QueryString = "" Then Return retval
        If g_DBAccess Is Nothing Then Return retval

        ' Get the value.
        retval = g_DBAccess.GetSingleValueAsLong(m__QueryString, connection, -1, 60, True, "TimeOfBestInSeconds", False, False, False, "")

        ' And we're done.
        Return retval
    End Function

    ' EARLIEST TIME THAT WE SEE PLATEAU
    Public Function TimeOfPlateauInSeconds(Optional ByVal plateauPercentage As Double = 0.1, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim m__QueryString As String
        Dim dblBestScore, dblPlateauScore As Double
        Dim retval As Integer = -1

        ' Preliminaries.
        m__QueryString = clsDPModel.QueryStringForBestScoreForExperiment(m_ID)
        If m__QueryString = "" Then Return retval
        If g_DBAccess Is Nothing Then Return retval

        ' Get the value - don't let this be negative.
        dblBestScore = g_DBAccess.GetSingleValueAsDouble(m__QueryString, connection, -1, 60, True, "TimeOfPlateauInSeconds_Score", False, False, "")
        ' The best score is treated as a percentage, and only values strictly between 0 and 100
        ' are used; anything else, including the -1 default, returns -1.
        If dblBestScore <= 0 OrElse dblBestScore >= 100 Then Return retval

        ' Figure out our target.
        dblPlateauScore = dblBestScore - (100 - dblBestScore) * plateauPercentage
        ' The target sits a fraction of the remaining headroom below the best. Example: best 90
        ' with 0.1 gives 90 - 10 * 0.1 = 89, so the time of the first model above 89 is returned.
        ' A large plateauPercentage can push the target to 0 or below, which returns -1.
        If dblPlateauScore <= 0 Then Return retval

        ' Look for the first one about this.
        m__QueryString = clsDPModel.QueryStringForTimeOfFirstModelAboveScore(m_ID, dblPlateauScore)
        If m__QueryString = "" Then Return retval

        ' Get the value and we're done.
        Return g_DBAccess.GetSingleValueAsLong(m__QueryString, connection, -1, 60, True, "TimeOfPlateauInSeconds", False, False, False, "")
    End Function

    ' TOTAL EXPERIMENTS THAT ARE AVAILABLE FOR USE IN THIS EXPERIMENT.
    Public Function TotalExperimentRows(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal useRawRowsForEstimateIfNotAvailable As Boolean = False) As Long
        ' Bug fix for 10437.
        If Not Storage_LoadProject(False, connection) Then Return -1
        ' Returns -1 if the project cannot be loaded; otherwise the count comes from the project's
        ' OptimizationRows.
        Return m_Project.OptimizationRows(connection, useRawRowsForEstimateIfNotAvailable)
    End Function

    ' TOTAL OBSERVATIONS IN SET (PRE/POST FILTER) and the usedEstimate (external table) flag. 
    Public Function TotalProjectRows(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal useRawRowsForEstimateIfNotAvailable As Boolean = False, Optional ByRef usedEstimate As Boolean = False) As Long
        ' Bug fix for 10437.
        usedEstimate = False
        ' usedEstimate was reset just above, so a failed project load reports -1 with usedEstimate
        ' False; otherwise the project sets it ByRef.
        If Not Storage_LoadProject(False, connection) Then Return -1
        Return m_Project.TotalRows(connection, useRawRowsForEstimateIfNotAvailable, usedEstimate)
    End Function

#End Region ' Properties

#Region " Experiment Related Methods "

    ' returns true if they all succeeded.
    Public Function CalculatePendingNeuralPotentials(ByVal threadController As clsDPThreadController) As Boolean
        ' Starts True and is turned False by any failure, which also ends the column loop at its
        ' next pass.
        Dim blnReturn As Boolean = True
        Dim objConnection As clsDPDatabaseConnectionWrapper = Nothing
        Dim strFailMessage As String
        Dim flgDidOpenConnection As Boolean
        Dim flgWasValidConnection As Boolean

        ' Status text is set here and cleared near the end on every path, including failure paths.
        threadController.SetStatusText("Calculate Potentials for " & Me.Name, "", clsDPThreadController.StateEnum.Running)

        Dim workUnit As clsDPWorkUnit = Nothing

        strFailMessage = ""
        flgDidOpenConnection = False
        flgWasValidConnection = False

        ' The flag filled in here is handed to Database_CloseConnectionIfNeeded in Finally, so the
        ' close matches how the connection was obtained.
        If Database_OpenConnectionIfNeeded(objConnection, flgDidOpenConnection, True, True, "", 0) Then

            Try
                ' The potential calculation uses the Function_Internal_Support definition with
                ' internal ID 1; if it is missing, no column is processed.
                Dim objProcessingDefinition As clsDPProcessingDefinition = Database_ProcessingDefinitionForInternalID(clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support, 1, objConnection)
                If objProcessingDefinition Is Nothing Then
                    blnReturn = False
                    strFailMessage = "Could not get neural potential definition."
                Else

                    ' Get the experiment columns.
                    ' Inputs will be masked.
                    Dim colInputs As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.LookupOnly_InputOrPreprocessingOutput, 0, 0, 0, objConnection, True, False)
                    Dim colMaskedDesireds As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired, 0, 0, 0, objConnection, False, False)
                    ' One list is reused for every column, cleared and refilled each pass, so each
                    ' task sees exactly one input against all desired columns.
                    Dim colOneMaskedInput As New List(Of clsDPExperimentColumn)
                    ' Failing to load either list is reported without increasing the fail count;
                    ' only the no-desireds case below calls IncrementFailCount.
                    If colInputs Is Nothing OrElse colMaskedDesireds Is Nothing Then
                        blnReturn = False
                        strFailMessage = "Could not load experiment columns."

                        ' Do we have any work to do?
                    ElseIf colMaskedDesireds.Count = 0 Then
                        blnReturn = False
                        strFailMessage = "No cleaned desired output columns are defined."
                        IncrementFailCount(objConnection)
                    Else

                        ' Calculate pending neural potentials.
                        For Each exCol In colInputs
                            ' Did we fail last time through? Time to bail.
                            If Not blnReturn OrElse threadController.StopRequested(False) Then Exit For

                            ' The loop tests blnReturn and the stop request before each column, so
                            ' the first failure or a stop leaves the remaining columns
                            ' unprocessed.
                            colOneMaskedInput.Clear()
                            colOneMaskedInput.Add(exCol)

                            ' Report on the colum we're about to calculate.
                            threadController.SetStatusText("Calculating " & exCol.ReportString & " Potential", "", clsDPThreadController.StateEnum.Running)

                            ' Create the task to calculate the potential for this column.
                            Dim task As New clsDPTask(Me, m_ProjectID, objProcessingDefinition, Nothing, colOneMaskedInput, colMaskedDesireds, Nothing, 0, clsDPTask.SpecialCaseTypeEnum.Potential, True, objConnection)
                            ' The task is built with the Potential special case and the shared
                            ' connection; an invalid task ends the run.
                            If task.IsValid Then
                                ' Raw inputs are stored as a task through
                                ' Storage_AddIfUniqueVariation instead of being computed here. A
                                ' failure there only records a message, and blnReturn stays True.
                                If exCol.UsageType = clsDPExperimentColumn.ColumnUsageTypeEnum.Input Then

                                    ' If we have a potential for a raw input, just set it directly.
                                    If Not task.Storage_AddIfUniqueVariation(0, objConnection, 0, False, 0) Then strFailMessage = "Storage_AddIfUniqueVariation failed."

                                Else
                                    ' Create the work unit (but don't save it).
                                    workUnit = New clsDPWorkUnit(task, 0, True, objConnection)

                                    ' Perform the work.
                                    workUnit.SetState(clsDPWorkUnit.WorkUnitStateEnum.Running, Nothing, "", True)

                                    ' Inputs that come from preprocessing outputs are computed in
                                    ' this thread by a work unit that is not saved, which is set
                                    ' to Running before PerformWork.
                                    If Not workUnit.PerformWork(threadController) Then

                                        blnReturn = False
                                        strFailMessage = "Perform work failed."
                                        ' The column is marked Unavailable only when
                                        ' threadController.StopRequested(False) is False, so a run that was
                                        ' interrupted does not mark the column.
                                        If Not threadController.StopRequested(False) Then
                                            ' The column is passed Nothing rather than
                                            ' objConnection.
                                            exCol.SetState(clsDPExperimentColumn.ColumnStateEnum.Unavailable, Nothing, False)
                                            strFailMessage &= " " & exCol.DisplayName & " marked unavailable."
                                        End If

                                    End If

                                    ' Clean up.
                                    workUnit.ReleaseResources()

                                End If

                                ' Then we have a problem.
                            Else
                                ' An invalid task fails the run, and the loop stops at the next
                                ' column.
                                blnReturn = False
                                strFailMessage = "Could not create valid task for " & exCol.ReportString
                            End If

                            ' Clean up.
                            task.ReleaseResources()

                        Next exCol

                    End If

                End If

            Catch ex As Exception
                blnReturn = False
                ' The exception text replaces any earlier failure message.
                strFailMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod(), "connection", "")
            Finally
                ' Runs on success, failure and exception, so the connection is handled even when a
                ' task throws.
                Database_CloseConnectionIfNeeded(objConnection, flgDidOpenConnection, True)
                objConnection = Nothing
            End Try

        Else
            ' Without a connection nothing runs, and the message below reports it.
            blnReturn = False
            strFailMessage = "Could not get connection."
        End If

        ' Clears the status text set at the start and for each column.
        threadController.SetStatusText("", "", clsDPThreadController.StateEnum.Running)

        ' This passes True when the run succeeded or when threadController.StopRequested(False) is True.
        GenerateFailMessage(blnReturn OrElse threadController.StopRequested(False), MethodBase.GetCurrentMethod(), strFailMessage, "")

        ' The return value ignores stop requests: a stopped run that had failed returns False even
        ' though GenerateFailMessage received True.
        CalculatePendingNeuralPotentials = blnReturn

    End Function

#End Region ' Experiment Related Methods

End Class
