' Exposes the experiment's read-only values and the functions that change them, reading either
' from fields loaded into the object or from the database through g_DBAccess and the Database_ and
' QueryString helpers. Every Set function here follows one pattern: it takes the record lock with
' a refresh, changes the field only when the value differs, saves through HandleChange, and
' releases the lock in Finally. Best-model values are looked up again on each call.
' BestModelTopInputsTried builds a trial task for each top input by copying the best model's task,
' and checks whether that input has already been tried; BestModelTopInputsTriedReport turns its
' count into text. CanExpand refreshes the stored state at most every five seconds, and during an
' evolution loop it watches for the best model ID to change.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Data.Sql
Imports System.Security.AccessControl
Imports System.Math

Partial Class clsDPExperiment
    Inherits clsDPObject

#Region "Member variables"

#End Region

#Region "Property access methods"

#Region "Read-only Properties"

    ''' <summary>
    ''' Returns True only while each scanned top input is either already used by the best model or
    ''' has a completed task that adds it. The first input with no task, or with a task that is not
    ''' completed, sets the result to False and ends the scan, unless returnCurrentCount is set, in
    ''' which case scanning goes on so currentCount covers every row. An input whose trial task
    ''' fails AddInput, parameter setup or the experiment filters is skipped: it is not counted and
    ''' does not change the result. With no best model, no query, no rows or no best task, the
    ''' result stays True and the count stays 0. Example: three inputs, one in the model, one
    ''' completed, one missing, gives 2 and False.
    ''' </summary>
    Public Function BestModelTopInputsTried(inputsToCheck As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional returnCurrentCount As Boolean = False, Optional ByRef currentCount As Integer = 0) As Boolean
        Dim blnReturn As Boolean = True
        ' currentCount is ByRef, so it is reset here so that a value passed in by the caller is
        ' not added to.
        currentCount = 0

        Dim best As clsDPModel = BestModel(connection)
        If best IsNot Nothing Then
            Dim sql As String = clsDPExperimentColumn.QueryStringForExperimentTopInputs(m_ID, inputsToCheck)
            If sql <> "" Then
                Dim data As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If data IsNot Nothing Then
                    Dim bestTask As clsDPTask = best.Task(connection)
                    If bestTask IsNot Nothing Then
                        ' Both values are read once from the best task and reused for every
                        ' candidate input.
                        Dim smoothingEquivalence As Double = bestTask.TypicalSmoothingEquivalence(connection)
                        Dim samplesToWeightsRatio As Double = bestTask.SamplesToWeightsRatio(connection)

                        Try
                            ' returnCurrentCount keeps the loop going after blnReturn turns False,
                            ' which the report function needs to count every input.
                            While Not data.EOF AndAlso (blnReturn OrElse returnCurrentCount)
                                Dim column As New clsDPExperimentColumn(data)

                                ' An input the best model already uses counts as tried without
                                ' building a trial task.
                                If best.IncludesInput(CInt(column.ID), Nothing) Then
                                    currentCount += 1
                                Else
                                    ' The trial task is a seed copied from the best task, marked
                                    ' as an input-addition variation and labelled "Add " plus the
                                    ' column's display name.
                                    Dim newTask As New clsDPTask(bestTask, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, clsDPTask.EvolutionTypeEnum.InputAddition, "Add " & column.DisplayName, True, connection, False, False, Nothing, Nothing, clsDPTask.SpecialCaseTypeEnum.None, 0)

                                    ' AndAlso makes these steps run in order and stop at the first
                                    ' failure, so parameters are only reset after the input is
                                    ' added, and the filter check sees the adjusted task.
                                    If newTask.AddInput(column, connection) AndAlso _
                                       newTask.SetParametersToDefault_AdjustForNewInputs(samplesToWeightsRatio, smoothingEquivalence, connection) AndAlso _
                                       newTask.IsValidUnderExperimentFilters(PreprocessingLevel, NeuralProcessingLevel, TemporalProcessingLevel, connection) Then
                                        ' The variation key identifies this same variation among
                                        ' the experiment's tasks; an empty key leaves the input
                                        ' neither counted nor failing.
                                        Dim variationKey As String = newTask.TaskVariationKey(True, connection)
                                        If variationKey <> "" Then
                                            Dim existingTask As clsDPTask = Database_TaskForTaskVariationKey(variationKey, m_ID, m_ProjectID, connection)
                                            If existingTask IsNot Nothing Then
                                                ' A matching task that has not reached Completed
                                                ' still counts as untried, so the result is False
                                                ' but the count does not increase.
                                                If existingTask.TaskState < clsDPTask.TaskStateEnum.Completed Then
                                                    blnReturn = False
                                                Else
                                                    currentCount += 1
                                                End If
                                            Else
                                                blnReturn = False

                                                ' A missing variation is stored as a new task only
                                                ' off the main thread, and only when the best task's
                                                ' last complete evolution time is not the sentinel
                                                ' date that marks an unset time.
                                                If Not IsMainThread(0) AndAlso bestTask.LastCompleteEvolutionTime <> #12/30/1899# Then
                                                    newTask.Storage_AddIfUniqueVariation(0, connection, 0, False, CInt(bestTask.ID))
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                data.MoveNext()
                            End While
                        Catch ex As Exception
                        Finally
                            ' Finally closes the data set whether the loop ends normally, stops
                            ' early, or throws.
                            data.Close()
                            data = Nothing
                        End Try
                    Else
                        ' The data set is also closed on this path, where rows were fetched but
                        ' the best model has no task.
                        data.Close()
                        data = Nothing
                    End If
                End If
            End If
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Builds "tried/target" text, for example "7/20". The target is 20 when the halt trigger is
    ''' Never; otherwise it comes from TriggerLevelHalt_TopInputsTriedForBest for the current
    ''' trigger level. The Boolean result is ignored, and only the full count is used.
    ''' </summary>
    Public Function BestModelTopInputsTriedReport(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Dim inputsToCheck As Integer = 20

        If m_HaltExperimentTriggerLevel <> TriggerLevelEnum.Never Then
            inputsToCheck = TriggerLevelHalt_TopInputsTriedForBest(CInt(m_HaltExperimentTriggerLevel))
        End If

        Dim currentCount As Integer = 0
        BestModelTopInputsTried(inputsToCheck, connection, True, currentCount)

        Return currentCount & "/" & inputsToCheck
    End Function

    ''' <summary>
    ''' Each read runs a database lookup for the experiment's best-ranked model, so callers that
    ''' need it more than once should keep the returned object.
    ''' </summary>
    ReadOnly Property BestModel(Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional procClass As clsDPTask.ProcessingClassEnum = clsDPTask.ProcessingClassEnum.NumberOfClasses) As clsDPModel
        Get
            Return Database_BestRankedModelForExperimentID(m_ID, connection, procClass)
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the query string is empty or the lookup finds no value, because 0 is the
    ''' default passed to GetSingleValueAsLong.
    ''' </summary>
    ReadOnly Property BestModelID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim intReturn As Integer = 0

            Dim sql As String = clsDPModel.QueryStringForBestRankedModelIDForExperiment(m_ID)
            If sql <> "" Then intReturn = CInt(g_DBAccess.GetSingleValueAsLong(sql, connection, 0, 60, True, "BestModelID", False, False, False, ""))

            Return intReturn
        End Get
    End Property

    ''' <summary>
    ''' Loads the whole best model just to read its TaskID, then releases the model's resources at
    ''' once; the result is 0 when there is no best model.
    ''' </summary>
    ReadOnly Property BestModelTaskID(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim best As clsDPModel = BestModel(connection)

            If best IsNot Nothing Then
                BestModelTaskID = best.TaskID
                best.ReleaseResources()
            Else
                BestModelTaskID = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Fills three ByRef outputs from the best model's completed and generated variation counts,
    ''' optionally for one evolution type. percentCompleted is a fraction from 0 to 1, and it is
    ''' only computed once at least minimumTasksForPercentage variations exist. Example: 3 completed
    ''' of 8 gives 0.375, while 3 of 4 with the default minimum of 5 leaves it at 0. Returns False
    ''' only when there is no best model, with all outputs left at 0.
    ''' </summary>
    Public Function BestModelVariationCount(ByRef tasksCompleted As Integer, ByRef tasksGenerated As Integer, ByRef percentCompleted As Double, Optional evolutionType As clsDPTask.EvolutionTypeEnum = clsDPTask.EvolutionTypeEnum.None, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional minimumTasksForPercentage As Integer = 5) As Boolean
        Dim blnSuccess As Boolean = True

        tasksCompleted = 0
        tasksGenerated = 0
        percentCompleted = 0

        Dim best As clsDPModel = BestModel(connection)
        If best IsNot Nothing Then
            tasksCompleted = best.VariationsCount(True, connection, evolutionType)
            tasksGenerated = best.VariationsCount(False, connection, evolutionType)

            If tasksGenerated >= minimumTasksForPercentage Then
                percentCompleted = tasksCompleted / tasksGenerated
            End If
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ReadOnly Property BestPartialModel(partialModelIndex As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPModel
        Get
            Return Database_BestRankedPartialModelForExperimentID(m_ID, partialModelIndex, connection)
        End Get
    End Property

    ''' <summary>
    ''' The stored record is refreshed at most every five seconds, timed in UTC. A failed refresh
    ''' leaves the timestamp unchanged, so the next call tries again. Paused, Halted and Deleted
    ''' states block expansion. In evolution-loop mode, a recorded best ID of -1 blocks expansion.
    ''' Otherwise the current best ID is polled at most every five seconds, timed with local Now.
    ''' </summary>
    ReadOnly Property CanExpand(Optional forEvolutionLoop As Boolean = False, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Dim blnReturn As Boolean = True

            If m_LastStateCheckUTCTime = #12/30/1899# OrElse _
               DateTime.UtcNow.Subtract(m_LastStateCheckUTCTime).TotalSeconds > 5 Then
                If Storage_Refresh(connection) Then
                    m_LastStateCheckUTCTime = Date.UtcNow
                End If
            End If

            blnReturn = (State <> ExperimentStateEnum.Paused AndAlso State <> ExperimentStateEnum.Halted AndAlso State <> ExperimentStateEnum.Deleted)

            If forEvolutionLoop Then
                If blnReturn Then
                    If m_BestModelIDDuringEvolution = -1 Then
                        blnReturn = False
                    Else
                        If m_BestModelIDLastCheck = #12/30/1899# OrElse _
                           Now.Subtract(m_BestModelIDLastCheck).TotalSeconds > 5 Then
                            Dim currentBestID As Integer = BestModelID(connection)

                            ' A change from a recorded ID of 0 only records the first best ID. A
                            ' change from a nonzero ID makes this call return False and records
                            ' the new ID. Example: recorded 12, now 15, gives False and records
                            ' 15.
                            If currentBestID <> m_BestModelIDDuringEvolution Then
                                If m_BestModelIDDuringEvolution <> 0 Then
                                    blnReturn = False
                                    m_BestModelIDDuringEvolution = -1
                                End If
                                m_BestModelIDDuringEvolution = currentBestID
                            End If

                            m_BestModelIDLastCheck = Now
                        End If
                    End If
                End If
            End If

            Return blnReturn
        End Get
    End Property

    ReadOnly Property CanUsePartialModels(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Return (NumberOfPartialModels(connection) > 0)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the query is empty, no data set comes back, or reading fails, and an
    ''' empty list when there are no rows. With requirePotentialOnly set, only maxColumns is passed
    ''' to the query, and usageType, minScoreForNonRaw, forceIncludedDepth and needBaseTasksOnTop
    ''' are ignored.
    ''' </summary>
    ReadOnly Property Columns(Optional ByVal usageType As clsDPExperimentColumn.ColumnUsageTypeEnum = clsDPExperimentColumn.ColumnUsageTypeEnum.Unset, Optional ByVal minScoreForNonRaw As Double = 0, Optional ByVal forceIncludedDepth As Integer = 0, Optional ByVal maxColumns As Integer = 0, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional requirePotentialOnly As Boolean = False, Optional needBaseTasksOnTop As Boolean = False) As List(Of clsDPExperimentColumn)
        Get
            Dim lstReturn As List(Of clsDPExperimentColumn) = Nothing

            Dim sql As String
            If requirePotentialOnly Then
                sql = clsDPExperimentColumn.QueryStringForExperimentIDRequiringNeuralPotential(CInt(ID), maxColumns, False)
            Else
                sql = clsDPExperimentColumn.QueryStringForExperimentIDAndAvailable(CInt(ID), usageType, minScoreForNonRaw, forceIncludedDepth, maxColumns, needBaseTasksOnTop)
            End If

            If sql <> "" Then
                Dim data As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If data IsNot Nothing Then
                    Try
                        lstReturn = New List(Of clsDPExperimentColumn)

                        While Not data.EOF
                            lstReturn.Add(New clsDPExperimentColumn(data))

                            data.MoveNext()
                        End While
                    Catch ex As Exception
                        ' A read error discards the rows read so far, so callers never get a
                        ' partial list.
                        lstReturn = Nothing
                    Finally
                        data.Close()
                        data = Nothing
                    End Try
                End If
            End If

            Return lstReturn
        End Get
    End Property

    ''' <summary>
    ''' Runs UpdateConditionInformation on every read and returns the cached field it fills, or
    ''' Nothing when the update fails.
    ''' </summary>
    ReadOnly Property ConditionInformation(Optional setInputsToTotalRaw As Boolean = False, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingListItemParameter.ConditionInformationClass
        Get
            If UpdateConditionInformation(setInputsToTotalRaw, connection) Then
                ConditionInformation = m_ConditionInformation
            Else
                ConditionInformation = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the allocation only after Storage_LoadDataAllocation succeeds, and Nothing when the
    ''' load fails or leaves no object.
    ''' </summary>
    ReadOnly Property DataAllocation(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation
        Get
            DataAllocation = Nothing

            If Storage_LoadDataAllocation(connection) Then
                If m_DataAllocation IsNot Nothing Then
                    DataAllocation = m_DataAllocation
                End If
            End If
        End Get
    End Property
    ReadOnly Property DataAllocationID() As Integer
        Get
            Return m_DataAllocationID
        End Get
    End Property

    ''' <summary>
    ''' Values of 0 or less are rejected without taking the lock. On a real change, a previously
    ''' loaded allocation is released only if it was loaded locally, and the field is cleared so the
    ''' next DataAllocation read loads the new one. The cached condition information is also
    ''' cleared, after the save.
    ''' </summary>
    Public Function SetDataAllocationID(value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        If value <= 0 Then
            blnSuccess = False
        ElseIf Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_DataAllocationID Then
                    m_DataAllocationID = value
                    If m_DataAllocation IsNot Nothing AndAlso m_DataAllocationLoadedLocally Then m_DataAllocation.ReleaseResources()
                    m_DataAllocation = Nothing
                    m_DataAllocationLoadedLocally = False
                    blnSuccess = HandleChange(connection)
                    m_ConditionInformation = Nothing
                End If
            Catch ex As Exception
                blnSuccess = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ReadOnly Property DataIsSequential(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            ' Falls back to False whenever the project cannot be loaded, so a load failure looks
            ' the same as non-sequential data.
            If Storage_LoadProject(False, connection) Then
                DataIsSequential = m_Project.DataIsSequential
            Else
                DataIsSequential = False
            End If
        End Get
    End Property

    ReadOnly Property DesiredColumnIDForPartialModelIndex(partialModelIndex As Integer, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim intReturn As Integer = 0

            ' partialModelIndex is 1-based, so index 1 reads desiredColumns(0). Values of 0 or
            ' less return 0. With 4 desired columns, indexes 1 to 4 return an ID.
            If partialModelIndex > 0 Then
                ' Each call queries the full list of desired columns again; an index past its end
                ' gives 0.
                Dim desiredColumns As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired, , , , connection)
                If desiredColumns IsNot Nothing AndAlso partialModelIndex <= desiredColumns.Count Then
                    intReturn = CInt(desiredColumns(partialModelIndex - 1).ID)
                End If
            End If

            Return intReturn
        End Get
    End Property

    ReadOnly Property DisplayChecksum() As Integer
        Get
            ' Adds the numeric state to ChecksumForString of the name, so a change to either one
            ' alters the sum unless the two changes cancel out.
            Return CInt(m_State + ChecksumForString(m_Name))
        End Get
    End Property

    ''' <summary>
    ''' Only Parameters and Topology have stored priorities; every other evolution type reports
    ''' Normal.
    ''' </summary>
    Public Function EvolutionPriorityForType(evolutionType As clsDPTask.EvolutionTypeEnum) As EvolutionPriorityEnum
        If evolutionType = clsDPTask.EvolutionTypeEnum.Parameters Then
            EvolutionPriorityForType = m_EvolveNNParameterPriority
        ElseIf evolutionType = clsDPTask.EvolutionTypeEnum.Topology Then
            EvolutionPriorityForType = m_EvolveNNTopologyPriority
        Else
            EvolutionPriorityForType = EvolutionPriorityEnum.Normal
        End If
    End Function

    ''' <summary>
    ''' For types other than Parameters and Topology, the current value is taken to be Normal.
    ''' Setting Normal for such a type returns True and does nothing, while any other value returns
    ''' False without saving. A real change requests a neural-only update of pending task priorities
    ''' before saving through HandleChange.
    ''' </summary>
    Public Function SetEvolutionPriorityForType(value As EvolutionPriorityEnum, evolutionType As clsDPTask.EvolutionTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> EvolutionPriorityForType(evolutionType) Then
                    If evolutionType = clsDPTask.EvolutionTypeEnum.Parameters Then
                        m_EvolveNNParameterPriority = value
                    ElseIf evolutionType = clsDPTask.EvolutionTypeEnum.Topology Then
                        m_EvolveNNTopologyPriority = value
                    Else
                        blnSuccess = False
                    End If

                    If blnSuccess Then
                        RequestPendingTaskPriorityUpdate(PendingTaskPriorityUpdateEnum.NeuralOnly, connection, True)
                    End If

                    If blnSuccess Then
                        blnSuccess = HandleChange(connection)
                    End If
                End If
            Catch ex As Exception
                blnSuccess = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Converts the stored priority to a weight through EvolutionPriorityEnumMultiplier, indexed by
    ''' its integer value; every other type gets weight 1.
    ''' </summary>
    Public Function EvolutionWeightForType(evolutionType As clsDPTask.EvolutionTypeEnum) As Double
        If evolutionType = clsDPTask.EvolutionTypeEnum.Parameters Then
            EvolutionWeightForType = EvolutionPriorityEnumMultiplier(CInt(m_EvolveNNParameterPriority))
        ElseIf evolutionType = clsDPTask.EvolutionTypeEnum.Topology Then
            EvolutionWeightForType = EvolutionPriorityEnumMultiplier(CInt(m_EvolveNNTopologyPriority))
        Else
            EvolutionWeightForType = 1
        End If
    End Function

    ''' <summary>
    ''' Returns -1 when the project cannot be loaded; otherwise it returns the project's
    ''' optimization first row, optionally estimated from raw rows.
    ''' </summary>
    Public Function ExperimentDataFirstRow(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal useRawRowsForEstimateIfNotAvailable As Boolean = False) As Long
        ExperimentDataFirstRow = -1

        If Storage_LoadProject(False, connection) Then
            ExperimentDataFirstRow = m_Project.OptimizationFirstRow(connection, useRawRowsForEstimateIfNotAvailable)
        End If
    End Function

    ReadOnly Property FirstProcessingTime() As Date
        Get
            Return m_FirstProcessingTime
        End Get
    End Property

    ReadOnly Property HaltExperimentTriggerLevel() As TriggerLevelEnum
        Get
            Return m_HaltExperimentTriggerLevel
        End Get
    End Property

    ''' <summary>
    ''' The trigger level set here also sets the target count in BestModelTopInputsTriedReport and
    ''' the text of HaltPendingConditionString.
    ''' </summary>
    Public Function SetHaltExperimentTriggerLevel(value As TriggerLevelEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_HaltExperimentTriggerLevel Then
                    m_HaltExperimentTriggerLevel = value
                    blnSuccess = HandleChange(connection)
                End If
            Catch ex As Exception
                blnSuccess = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ReadOnly Property HaltPendingConditionString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' The connection argument is not used; the text depends only on the loaded trigger
            ' level.
            HaltPendingConditionString = ""

            If m_HaltExperimentTriggerLevel = TriggerLevelEnum.Never Then
                HaltPendingConditionString = "Experiment is running without any halt conditions."
            Else
                HaltPendingConditionString = "Experiment will halt on " & TriggerLevelEnumString(CInt(m_HaltExperimentTriggerLevel)) & " conditions."
            End If
        End Get
    End Property

    ReadOnly Property HaltReasonString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' m_HaltedReason is appended straight after "Experiment halted when ", so it is
            ' expected to read as the rest of that sentence.
            If m_HaltedReason <> "" Then
                HaltReasonString = "Experiment halted when " & m_HaltedReason
            Else
                HaltReasonString = "Experiment halted based on action triggers."
            End If
        End Get
    End Property

    ReadOnly Property InputsEvaluatedReport(includeEvaluated As Boolean, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' A failed count query yields 0 through the default value, so it reports the same as
            ' having no inputs.
            Dim inputCount As Integer = CInt(g_DBAccess.GetSingleValueAsLong(clsDPExperimentColumn.QueryStringForExperimentInputCount(CInt(ID), False), connection, 0, 60, True, "InputsEvaluatedReport.InputCount", False, False, False, ""))

            ' Example: 12 inputs gives "12 Inputs Evaluated" with includeEvaluated, or "12 Inputs"
            ' without it; 0 inputs gives "" or "None".
            If inputCount > 0 Then
                InputsEvaluatedReport = inputCount & " Inputs"
                If includeEvaluated Then InputsEvaluatedReport &= " Evaluated"
            Else
                If includeEvaluated Then
                    InputsEvaluatedReport = ""
                Else
                    InputsEvaluatedReport = "None"
                End If
            End If
        End Get
    End Property

    ReadOnly Property IsPrediction(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            If Storage_LoadProject(False, connection) Then
                IsPrediction = m_Project.IsPrediction
            Else
                IsPrediction = False
            End If
        End Get
    End Property

    ''' <summary>
    ''' True in the states QueryStringForActiveExperiments selects (Processing up to Halted), in
    ''' which the engine processes the experiment. The state is the one loaded, so connection is
    ''' not read.
    ''' </summary>
    ReadOnly Property IsProcessing(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get
            Return (m_State >= ExperimentStateEnum.Processing AndAlso m_State < ExperimentStateEnum.Halted)
        End Get
    End Property

    ReadOnly Property IsStopped() As Boolean
        Get
            ' Unlike CanExpand, this also treats PendingProcessor as stopped, and does not include
            ' Deleted.
            Return (m_State = ExperimentStateEnum.Paused OrElse m_State = ExperimentStateEnum.Halted OrElse m_State = ExperimentStateEnum.PendingProcessor)
        End Get
    End Property

    ReadOnly Property LastWorkUnitClaimedTime() As Date
        Get
            Return m_LastWorkUnitClaimedTime
        End Get
    End Property

    ''' <summary>
    ''' Same lock, compare and save pattern, so each new claim time is written through HandleChange
    ''' while the record is locked.
    ''' </summary>
    Public Function SetLastWorkUnitClaimedTime(value As Date, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_LastWorkUnitClaimedTime Then
                    m_LastWorkUnitClaimedTime = value
                    blnSuccess = HandleChange(connection)
                End If
            Catch ex As Exception
                blnSuccess = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ReadOnly Property LocalExperimentNumber() As Integer
        Get
            Return m_LocalExperimentNumber
        End Get
    End Property

    ReadOnly Property ModelsEvaluated(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            ' Counts with a time argument of 0, the same query that ModelsEvaluatedReport and
            ' ModelsSinceBest use with other times; a failed lookup reports 0.
            Return CInt(g_DBAccess.GetSingleValueAsLong(clsDPModel.QueryStringForExperimentCount(CInt(ID), 0), connection, 0, 60, True, "ModelsEvaluated.ModelCount", False, False, False, ""))
        End Get
    End Property

    ''' <summary>
    ''' Same text rules as InputsEvaluatedReport, for example "5 Models Evaluated", with "" or
    ''' "None" when there are no models.
    ''' </summary>
    ReadOnly Property ModelsEvaluatedReport(includeEvaluated As Boolean, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim modelCount As Integer = CInt(g_DBAccess.GetSingleValueAsLong(clsDPModel.QueryStringForExperimentCount(CInt(ID), 0), connection, 0, 60, True, "ModelsEvaluatedReport.ModelCount", False, False, False, ""))

            If modelCount > 0 Then
                ModelsEvaluatedReport = modelCount & " Models"
                If includeEvaluated Then ModelsEvaluatedReport &= " Evaluated"
            Else
                If includeEvaluated Then
                    ModelsEvaluatedReport = ""
                Else
                    ModelsEvaluatedReport = "None"
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Passes TimeOfBestInSeconds as the time argument of the count query; -1 means the query
    ''' string was empty or the lookup gave no value.
    ''' </summary>
    Public Function ModelsSinceBest(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim intReturn As Integer = -1

        Dim sql As String = clsDPModel.QueryStringForExperimentCount(m_ID, TimeOfBestInSeconds(connection))
        If sql <> "" Then
            intReturn = CInt(g_DBAccess.GetSingleValueAsLong(sql, connection, -1, 60, True, "ModelsSinceBest", False, False, False, ""))
        End If

        Return intReturn
    End Function

    ''' <summary>
    ''' Works like ModelsSinceBest, but uses the time from TimeOfPlateauInSeconds for
    ''' plateauPercentage, 0.1 by default; -1 signals an empty query or a failed lookup.
    ''' </summary>
    Public Function ModelsDuringPlateau(Optional plateauPercentage As Double = 0.1,
                                        Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim intReturn As Integer = -1

        Dim sql As String = clsDPModel.QueryStringForExperimentCount(m_ID, TimeOfPlateauInSeconds(plateauPercentage, connection))
        If sql <> "" Then
            intReturn = CInt(g_DBAccess.GetSingleValueAsLong(sql, connection, -1, 60, True, "ModelsSincePlateau", False, False, False, ""))
        End If

        Return intReturn
    End Function
    ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' A name change also changes DisplayChecksum, which adds a checksum of the name.
    ''' </summary>
    Public Function SetName(value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_Name Then
                    m_Name = value
                    blnSuccess = HandleChange(connection)
                End If
            Catch ex As Exception
                blnSuccess = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Three outcomes: 0 when no processing list is set, -1 when the list cannot be loaded, and
    ''' otherwise the list's unfiltered neural processing count.
    ''' </summary>
    ReadOnly Property NeuralProcessingAvailableCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            If m_ProcessingListID = 0 Then
                NeuralProcessingAvailableCount = 0
            ElseIf Storage_LoadProcessingList(False, connection) Then
                NeuralProcessingAvailableCount = m_ProcessingList.NeuralProcessingCount(connection)
            Else
                NeuralProcessingAvailableCount = -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Unlike NeuralProcessingAvailableCount, this count is filtered by the experiment's neural and
    ''' temporal levels and by condition information refreshed with setInputsToTotalRaw True; it
    ''' returns -1 if either load fails.
    ''' </summary>
    ReadOnly Property NeuralProcessingCount(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            If m_ProcessingListID = 0 Then
                NeuralProcessingCount = 0
            ElseIf Storage_LoadProcessingList(False, connection) AndAlso _
                   UpdateConditionInformation(True, connection) Then
                NeuralProcessingCount = m_ProcessingList.FilteredNeuralProcessingCount(m_NeuralProcessingLevel, m_TemporalProcessingLevel, m_ConditionInformation, connection)
            Else
                NeuralProcessingCount = -1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns empty text both when no processing list is set and when it cannot be loaded, so
    ''' callers cannot tell these cases apart.
    ''' </summary>
    ReadOnly Property NeuralCountString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If m_ProcessingListID = 0 Then
                NeuralCountString = ""
            ElseIf Storage_LoadProcessingList(False, connection) Then
                NeuralCountString = m_ProcessingList.NeuralCountString(connection)
            Else
                NeuralCountString = ""
            End If
        End Get
    End Property

    ReadOnly Property NeuralPotentialRatio() As Double
        Get
            Return m_NeuralPotentialRatio
        End Get
    End Property

    ReadOnly Property NeuralProcessingLevel() As NeuralProcessingLevelEnum
        Get
            Return m_NeuralProcessingLevel
        End Get
    End Property

    ''' <summary>
    ''' The level set here is used in NeuralProcessingCount filtering and in the experiment-filter
    ''' check of BestModelTopInputsTried.
    ''' </summary>
    Public Function SetNeuralProcessingLevel(value As NeuralProcessingLevelEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim blnSuccess As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
            Try
                If value <> m_NeuralProcessingLevel Then
                    m_NeuralProcessingLevel = value
                    blnSuccess = HandleChange(connection)
                End If
            Catch ex As Exception
                blnSuccess = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Every read uses up a number: under the record lock it increments the partial-model or
    ''' full-model counter, saves, and returns the new value. Example: a last model number of 41
    ''' returns 42 and stores 42. It returns 0 when the lock, the save or anything else fails. When
    ''' the save fails, the in-memory counter stays incremented.
    ''' </summary>
    ReadOnly Property NextLocalModelNumber(Optional forPartialModel As Boolean = False, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim blnSuccess As Boolean = True
            NextLocalModelNumber = 0

            If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
                Try
                    If forPartialModel Then
                        m_LastLocalPartialModelNumber += 1
                    Else
                        m_LastLocalModelNumber += 1
                    End If

                    If HandleChange(connection) Then
                        If forPartialModel Then
                            NextLocalModelNumber = m_LastLocalPartialModelNumber
                        Else
                            NextLocalModelNumber = m_LastLocalModelNumber
                        End If
                    Else
                        blnSuccess = False
                    End If
                Catch ex As Exception
                    blnSuccess = False
                Finally
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                blnSuccess = False
            End If
        End Get
    End Property

    ReadOnly Property Notes() As String
        Get
            Return m_Notes
        End Get
    End Property

#End Region

#End Region

End Class
