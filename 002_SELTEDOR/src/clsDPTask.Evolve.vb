Imports System.Collections.ObjectModel

Imports PLUSManaged


Partial Class clsDPTask
    Inherits clsDPObject
    Implements IComparable(Of clsDPTask)


#Region "TaskKey constants"
#End Region

#Region "Parameters"
#Region "Data"
    '   Task-specific, database-tracked data.

    '   Non-persistent objects

    '   Non-persistent values
#End Region

#Region "Evolution Information"
    ''' <summary>
    ''' Returns "?" when the index is past both strings or on any exception. A character present in
    ''' only one string passes through unchanged and is not folded into the 48 to 122 range.
    ''' </summary>
    Private Function TaskVariationKey_CombineChars(ByVal string1 As String, ByVal string2 As String, ByVal index As Integer) As String
        '   Coming in, both strings have been padded to the same length

        Try
            If index < string1.Length AndAlso index < string2.Length Then
                '   Both strings contain characters; combine them
                Return CStr(Chr(((Asc(string1.Chars(index)) + Asc(string2.Chars(index))) Mod TASKKEY_COMBINE_TOTALCHARS) + TASKKEY_COMBINE_MINCHAR))
            ElseIf index < string1.Length Then
                '   Only one string contains characters; use them
                Return CStr(string1.Chars(index))
            ElseIf index < string2.Length Then
                Return CStr(string2.Chars(index))
            Else
                Return "?"
            End If
        Catch ex As Exception
            Return "?"
        End Try
    End Function
    ''' <summary>
    ''' Joins the key segments of evolvable parameters with commas in m_Parameters order, so two
    ''' keys match only when their segments come in the same order. An excluded ID of 0 leaves every
    ''' parameter in unless one has ID 0. Empty when parameters cannot be loaded or none can be
    ''' evolved.
    ''' </summary>
    Public ReadOnly Property TaskVariationKeyForParameters(Optional ByVal excludeProcessingDefinitionParameterID As Integer = 0, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim parameter As clsDPTaskParameter

            TaskVariationKeyForParameters = ""
            If Storage_LoadParameters(connection) = True Then
                For Each parameter In m_Parameters
                    If Me.ParameterCanBeEvolved(parameter, connection) = True AndAlso parameter.ProcessingDefinitionParameterID(connection) <> excludeProcessingDefinitionParameterID Then
                        If TaskVariationKeyForParameters <> "" Then TaskVariationKeyForParameters &= ","
                        TaskVariationKeyForParameters &= parameter.TaskVariationKeySegment
                    End If
                Next
            End If
        End Get
    End Property
    ''' <summary>
    ''' History rows needed by a temporal task: 0 when input need not be sequential, 1 for crossing
    ''' data, the Count parameter for lag and difference types, and the Length parameter for window
    ''' types. Any other internal type gives -1. m_ProcessingDefinition must already be loaded.
    ''' </summary>
    Public ReadOnly Property TemporalBufferSize(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            TemporalBufferSize = 0
            If m_ProcessingDefinition.InputMustBeSequential = True Then
                Select Case Me.InternalProcessingType(connection)
                    Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_CrossingData
                        TemporalBufferSize = 1
                    Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Lag, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Difference, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_PercentDifference
                        ' A missing parameter reads as 0, giving a buffer of 0.
                        TemporalBufferSize = CLng(Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TemporalDelay), 0, connection))
                    Case clsDPProcessingDefinition.InternalProcessingEnum.Temporal_SimpleMovingAverage, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Highest, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Lowest, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_RowsSinceHighest, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_RowsSinceLowest, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_Variance, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_StandardDeviation, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_StandardDeviationsFromMean, _
                      clsDPProcessingDefinition.InternalProcessingEnum.Temporal_LinearRegression
                        '   Use TemporalWindow
                        TemporalBufferSize = CLng(Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.TemporalWindow), 0, connection))
                    Case Else
                        '   Should not get here
                        TemporalBufferSize = -1
                End Select
            End If
        End Get
    End Property
    Public ReadOnly Property TopologyName(Optional ByVal brief As Boolean = True, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If ProcessingType(connection) = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL Then
                '   Internal neural network
                If brief = True Then
                    TopologyName = clsDPProcessingDefinition.InternalNeuralNetworkEnum_BriefName(ProcessingInternalID(connection))
                Else
                    TopologyName = clsDPProcessingDefinition.InternalNeuralNetworkEnum_FullName(ProcessingInternalID(connection))
                End If
            ElseIf ProcessingType(connection) = clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL Then
                '   External neural network
                TopologyName = "External"
            ElseIf Me.InternalProcessingType = clsDPProcessingDefinition.InternalProcessingEnum.PartialModelCombiner Then
                TopologyName = "Combiner"
            Else
                TopologyName = "Unknown"
            End If
        End Get
    End Property
    ''' <summary>
    ''' -1 when the experiment cannot be loaded.
    ''' </summary>
    Public ReadOnly Property TotalExperimentRows(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            If Me.Storage_LoadExperiment(False, connection) = True Then
                TotalExperimentRows = m_Experiment.TotalExperimentRows(connection)
            Else
                TotalExperimentRows = -1
            End If
        End Get
    End Property
    ''' <summary>
    ''' The experiment takes precedence over the project when both IDs are set. Returns -1 when
    ''' neither ID is positive or loading fails.
    ''' </summary>
    Public ReadOnly Property TotalProjectRows(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Get
            TotalProjectRows = -1

            If m_ExperimentID > 0 Then
                If Me.Storage_LoadExperiment(False, connection) = True Then
                    TotalProjectRows = m_Experiment.TotalProjectRows(connection)
                End If
            ElseIf m_ProjectID > 0 Then
                If Me.Storage_LoadProject(False, connection) = True Then
                    TotalProjectRows = m_Project.TotalRows(connection)
                End If
            End If

        End Get
    End Property
    ''' <summary>
    ''' Worked case: best smoothing 0.5 gives 0.5 / 0.25 = 2. With 100 training rows and 2 inputs,
    ''' 100 ^ 0.25 is about 3.162, so 2 / 3.162 is about 0.632, and Sqrt(0.3 / 0.632) is about
    ''' 0.689. Stays 0 when the smoothing parameter is missing or not positive, and on any swallowed
    ''' exception.
    ''' </summary>
    Public ReadOnly Property TypicalSmoothingEquivalence(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            TypicalSmoothingEquivalence = 0
            Try
                Dim bestSmoothing As Double = Me.ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.PNNSmoothing), 0, connection)

                If bestSmoothing > 0 Then
                    Dim bestSmoothingEquivalenceAt0p5 As Double
                    ' ^ binds tighter than /, so this is 0.5 divided by the square of
                    ' bestSmoothing.
                    bestSmoothingEquivalenceAt0p5 = 0.5 / bestSmoothing ^ 2

                    Dim training_Equivalence As Integer = Me.NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, , , connection)
                    Dim training_EquivalenceAt0p5 As Double

                    ' Zero training rows makes the Double divisor 0, giving infinity rather than
                    ' an exception; the final result then comes out as 0.
                    training_EquivalenceAt0p5 = bestSmoothingEquivalenceAt0p5 / training_Equivalence ^ (0.5 / Me.NumberOfInputs(connection))

                    TypicalSmoothingEquivalence = Math.Sqrt(0.3 / training_EquivalenceAt0p5)
                End If
            Catch ex As Exception

            End Try
        End Get
    End Property
    Public ReadOnly Property WeightString(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            ' Empty when the weights cannot be loaded.
            If Me.Storage_LoadWeights(connection, False) = True Then
                WeightString = m_TaskWeights.WeightString
            Else
                WeightString = ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' When the weights cannot be loaded, an empty value still counts as success, since there is
    ''' nothing to store.
    ''' </summary>
    Public Function SetWeightString(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Me.Storage_LoadWeights(connection, True) = True Then
            success = m_TaskWeights.SetWeightString(value, connection)
        Else
            If value = "" Then
                success = True
            Else
                success = False
            End If
        End If

        Return success
    End Function
    ''' <summary>
    ''' The new column's ordinal is the input count plus 1, read before the Add, so ordinals are
    ''' 1-based. The display name is rebuilt only when one already exists.
    ''' </summary>
    Public Function AddInput(ByVal experimentInput As clsDPExperimentColumn, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        m_InputColumns.Add(New clsDPTaskColumn(CInt(Me.ID), experimentInput, clsDPTaskColumn.UsageTypeEnum.Input, Me.NumberOfInputs + 1, , m_DeferAddToDatabase, connection))

        If m_DisplayName <> "" Then success = Me.UpdateDisplayName(connection)

        Return success
    End Function
    ''' <summary>
    ''' Only tasks with results are evolved, and partial-model combiners never are.
    ''' </summary>
    Public Function CanBeEvolved() As Boolean
        CanBeEvolved = (Me.HasResults = True AndAlso Me.IsPartialModelCombiner = False)
    End Function
    ''' <summary>
    ''' A neural task may evolve parameters only when its no-parameters key is among those the
    ''' best-key query returns. An empty query string, a failed query or an exception leaves False.
    ''' Non-neural tasks always may.
    ''' </summary>
    Public Function CanEvolveParameters(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = False
        Dim tempSql As String
        Dim ds As clsDPDataSetWrapper

        If Me.IsNeuralProcessing = True Then
            tempSql = Me.QueryStringForBestTaskVariationKeyNoParameters(m_ExperimentID, m_ProcessingClass, m_ProcessingDefinitionID, m_ModelPartialIndex, MAX_VARIATIONS_EVOLVE_PARAMETERS)
            If tempSql <> "" Then
                ds = g_DBAccess.GetDataSetWrapper(tempSql, connection)
                If Not ds Is Nothing Then
                    Try
                        ' Stops at the first matching key.
                        Do While ds.EOF = False AndAlso success = False
                            If ds(0) = m_TaskVariationKeyNoParameters Then success = True
                            ds.MoveNext()
                        Loop
                    Catch ex As Exception
                    Finally
                        ds.Close()
                        ds = Nothing
                    End Try
                End If
            End If
        Else
            '   Internal processing can always run parameters
            success = True
        End If

        Return success
    End Function
    ''' <summary>
    ''' Clears only the in-memory list and always returns True.
    ''' </summary>
    Public Function ClearInputs() As Boolean
        Dim success As Boolean = True
        m_InputColumns.Clear()
        Return success
    End Function
    ''' <summary>
    ''' Runs input, parameter, topology and sample evolution in that order, each only while the
    ''' previous one succeeded. tasksAdded is a running total shared with callers, so only its
    ''' growth during this call counts as this call's work. The experiment argument is used only
    ''' when no experiment is already held.
    ''' </summary>
    Public Function Evolve(ByVal inputColumnList As List(Of clsDPExperimentColumn), ByVal inputListChecksum As Integer, ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef evolveStateChanged As Boolean = False, Optional ByRef experiment As clsDPExperiment = Nothing, Optional ByVal currentBestModelTaskID As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True


        If m_Experiment Is Nothing Then
            m_Experiment = experiment
        End If

        m_Evolve_CurrentBestModelTaskID = currentBestModelTaskID     '   CBM data collection Var

        If Me.CanBeEvolved = True Then
            Dim processingPriority As Double = Me.ConditionalProcessingPriority(connection)

            Dim originalTasksAddedAmount As Integer = tasksAdded
            If success AndAlso Me.Evolve_Inputs(inputColumnList, threadController, tasksAdded, connection) = False Then success = False
            If success AndAlso Me.Evolve_Parameters(threadController, tasksAdded, connection) = False Then success = False
            If success AndAlso Me.Evolve_Topology(threadController, tasksAdded, connection) = False Then success = False
            If success AndAlso Me.Evolve_Samples(threadController, tasksAdded, connection) = False Then success = False

            ' For example, tasksAdded entering at 12 and leaving at 15 gives 3 for this call.
            Dim tasksAddedAmount As Integer = tasksAdded - originalTasksAddedAmount
            ' Complete means every step succeeded and evolution was neither cancelled nor stopped
            ' by the experiment's CanExpand. Without a held experiment it is never complete.
            Dim evolutionComplete As Boolean = (success AndAlso Me.EvolveCanContinue(threadController, connection))

            ' The record is locked and written only when this call added tasks or finished a
            ' complete cycle; otherwise nothing is stored.
            If tasksAddedAmount > 0 OrElse evolutionComplete = True Then
                If Me.Storage_RequestRecordLockAndRefresh(connection, True) = True Then
                    Try
                        '   Get the count of all tasks added for this task ID
                        Dim tasksForSourceTask As Integer = CInt(Database_NumberOfTasksForSourceTaskID(m_ID, connection))
                        ' The database count of tasks for this source task is preferred, and -1
                        ' means it could not be read. In that case the stored count is kept unless
                        ' it is zero or negative, when this call's amount replaces it.
                        If tasksForSourceTask > -1 Then
                            m_EvolutionTasksGenerated = tasksForSourceTask

                        Else
                            'TasksAddedAmount is the plainspoken "# added during this run of Evolve."
                            '   0 indicates that there was an error evolving the task, otherwise TasksAdded >= 1.

                            'TasksAdded is the reference number that gets passed between evolution automation steps, including
                            '   Evolve, Parameters, Topology, Samples, Estimation.  Automated calls don't start at zero.  Therefore,
                            '   determining whether "zero tasks were added this time" is not possible when adding to m_EvolutionTasksGenerated.
                            If m_EvolutionTasksGenerated <= 0 Then m_EvolutionTasksGenerated = tasksAddedAmount

                        End If

                        If evolutionComplete = True Then
                            m_LastCompleteEvolutionTime = g_DBAccess.GetDatabaseTime(connection)
                            ' The input checksum is recorded only for a complete cycle that added
                            ' nothing.
                            If tasksAddedAmount = 0 Then m_LastEmptyEvolutionInputChecksum = inputListChecksum
                            evolveStateChanged = True
                        End If

                        If Me.HandleChange(connection) = False Then success = False

                    Catch ex As Exception
                        '   Something failed
                        success = False

                    Finally
                        ' Released in Finally so the lock is freed even when the count lookup or
                        ' HandleChange throws.
                        Me.Storage_ReleaseRecordLock(connection)
                    End Try
                Else
                    '   Couldn't lock task
                    success = False
                End If
            End If
        End If
        Me.GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod())
        Return success
    End Function
    Public Function EvolveCanContinue(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' A True result from the thread controller means cancellation was requested.
        If threadController.StopRequested(False) = True Then
            '   Cancel called for Evolvers; halt evolution
            EvolveCanContinue = False
        Else
            ' Without an experiment, evolution cannot continue. Code that reaches m_Experiment
            ' only after a True result here can rely on it being set.
            If m_Experiment IsNot Nothing Then
                EvolveCanContinue = m_Experiment.CanExpand(True, connection)
            Else
                '   Should not get here
                EvolveCanContinue = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Among tasks sharing this task's no-parameters key, picks those whose parameter key matches
    ''' once this parameter is left out. Reports the nearest values of this parameter below and
    ''' above the current one, each with whether that task has results. Returns False if the query
    ''' string is empty, the query fails or a row throws.
    ''' </summary>
    Protected Function Evolve_DetermineNearestParameterVariations(ByVal processingDefinitionParameterID As Integer, ByRef nextValueDown As Double, ByRef nextValueDownIsEvaluated As Boolean, ByRef nextValueUp As Double, ByRef nextValueUpIsEvaluated As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim taskVariationKeyNoParameter As String
        Dim currentParameterValue As Double
        Dim sql As String
        Dim task As clsDPTask
        Dim ds As clsDPDataSetWrapper


        ' Double.MaxValue for the lower neighbour and Double.MinValue for the upper one mean none
        ' was found. They stay that way when no sibling has a smaller or larger value, and values
        ' equal to the current one are ignored.
        nextValueDown = Double.MaxValue     'Min, Max
        nextValueDownIsEvaluated = False

        nextValueUp = Double.MinValue
        nextValueUpIsEvaluated = False

        taskVariationKeyNoParameter = Me.TaskVariationKeyForParameters(processingDefinitionParameterID, connection)
        currentParameterValue = Me.ParameterValue(processingDefinitionParameterID, , connection)

        ' The query narrows by the no-parameters key; the per-row key comparison then also
        ' requires every other evolvable parameter to match.
        sql = QueryStringForTaskVariationKeyNoParameters(m_TaskVariationKeyNoParameters, m_ExperimentID)
        If sql <> "" Then
            ds = g_DBAccess.GetDataSetWrapper(sql, connection)
            If Not ds Is Nothing Then
                Try
                    Do While ds.EOF = False AndAlso success = True
                        task = New clsDPTask(ds)
                        If task.TaskVariationKeyForParameters(processingDefinitionParameterID, connection) = taskVariationKeyNoParameter Then
                            Dim tempValue As Double
                            tempValue = task.ParameterValue(processingDefinitionParameterID, , connection)
                            If tempValue < currentParameterValue Then
                                ' The test against the sentinel is required. While nextValueDown
                                ' is still Double.MaxValue, tempValue > nextValueDown can never be
                                ' true, so the first lower value would otherwise be lost. The
                                ' upper search below depends on the same test.
                                If nextValueDown = Double.MaxValue OrElse tempValue > nextValueDown Then
                                    nextValueDown = tempValue
                                    nextValueDownIsEvaluated = task.HasResults
                                End If
                            ElseIf tempValue > currentParameterValue Then
                                If nextValueUp = Double.MinValue OrElse tempValue < nextValueUp Then
                                    nextValueUp = tempValue
                                    nextValueUpIsEvaluated = task.HasResults
                                End If
                            End If
                        End If
                        task.ReleaseResources()
                        ds.MoveNext()
                    Loop
                Catch ex As Exception
                    success = False
                Finally
                    ds.Close()
                    ds = Nothing
                End Try
            Else
                '   Query failed
                success = False
            End If
        Else
            '   Something wrong with adding to query
            success = False
        End If

        Return success
    End Function


    ''' <summary>
    ''' The order is add, remove, replace. A failure skips the later steps, and the fail message
    ''' names the step that failed.
    ''' </summary>
    Protected Function Evolve_Inputs(ByVal inputColumnList As List(Of clsDPExperimentColumn), ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        '   No input sort for external tasks (up to the external entity)
        '   Replace inputs.
        '       Increasing is done with ADD.  Reduction is done internally as split/combine for neural inputs.
        '       Replace replaces, e.g., MS with MS2.
        '   Add/remove is the same function for deferred tasks.

        '       For any input that is in its really-best state (not a "Secondary" search), add a replacement option to test (Experiment.ChainSearchDepth).  

        Dim success As Boolean = True
        Dim tempString As String = ""
        Dim tempBoolean As Boolean

        If success = True AndAlso Me.Evolve_Inputs_Add(inputColumnList, threadController, tasksAdded, connection) = False Then
            success = False
            tempString = "Add failed."
        End If

        If success = True AndAlso Me.Evolve_Inputs_Remove(inputColumnList, threadController, tasksAdded, connection) = False Then
            success = False
            tempString = "Remove failed."
        End If

        If success = True AndAlso Me.Evolve_Inputs_Replace(inputColumnList, threadController, tasksAdded, connection) = False Then
            success = False
            tempString = "Replace failed."
        End If

        Me.GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), tempString)
        Return success
    End Function
    ''' <summary>
    ''' Runs while below the input maximum; a maximum of 0 means no limit. Builds one variant per
    ''' unused column, and variants failing the experiment filters are dropped without failing the
    ''' run. A failed AddInput or defaults adjustment marks failure but the loop goes on; a storage
    ''' failure stops it.
    ''' </summary>
    Protected Function Evolve_Inputs_Add(ByVal inputColumnList As List(Of clsDPExperimentColumn), ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        '   We never have to worry about this being called for neural networks, since
        '       it's never called when the NN input limit has been reached.
        Dim success As Boolean = True
        Dim tempString As String = ""

        Dim availableInputColumn As clsDPExperimentColumn
        Dim task As clsDPTask
        Dim tempDouble As Double
        Dim samplesRatio As Double

        '   Change all FAILs, generate a message, to allow specification.
        '   Adding this task is not a critical error, just continue with other inputs
        '       on failure.


        tempDouble = Me.TypicalSmoothingEquivalence(connection)
        ' Both adjustment inputs are read from this task once, before the loop, and shared by
        ' every variant.
        samplesRatio = Me.SamplesToWeightsRatio(connection)
        If Me.NumberOfInputs < Me.MaximumNumberOfInputs OrElse Me.MaximumNumberOfInputs = 0 Then
            For Each availableInputColumn In inputColumnList
                If Me.InputIsUsed(availableInputColumn, Nothing) = False Then
                    ' A cancel skips the remaining columns without marking failure.
                    If Me.EvolveCanContinue(threadController, connection) = True Then
                        '   The cancel variable hasn't been set yet
                        task = New clsDPTask(Me, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, EvolutionTypeEnum.InputAddition, "Add " & availableInputColumn.DisplayName, True, connection)
                        If task.AddInput(availableInputColumn, connection) = True Then
                            If task.SetParametersToDefault_AdjustForNewInputs(samplesRatio, tempDouble, connection) = True Then
                                '   Unlike replace, we don't have to check for new filrst here.  We know for a fact that the total # of inputs after add is a valid option because:
                                '       1.  We know the input limits
                                '       1.  We know that the input list currently has a valid number of inputs.
                                '
                                '   However, check to ensure compatible with model filters.
                                If task.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) = True Then
                                    '   Does not add if not unique name.
                                    If task.Storage_AddIfUniqueVariation(tasksAdded, connection, , , m_Evolve_CurrentBestModelTaskID) = False Then
                                        success = False
                                        tempString = "Could not add add-input variation: " & task.DisplayName
                                        task.ReleaseResources()
                                        Exit For
                                    End If
                                End If
                            Else
                                success = False
                                tempString = "Adjust defaults failed."
                            End If
                        Else
                            success = False
                            tempString = "Add input failed for " & availableInputColumn.DisplayName
                        End If
                        task.ReleaseResources()
                    End If
                End If
            Next availableInputColumn
        End If

        Me.GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), tempString)
        Return success
    End Function
    Protected Function Evolve_Inputs_Remove(ByVal inputColumnList As List(Of clsDPExperimentColumn), ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim tempString As String = ""

        Dim taskColumn As clsDPTaskColumn
        Dim task As clsDPTask
        Dim model As clsDPModel
        Dim i As Integer
        Dim tempInteger As Integer
        Dim reduceChunk As Integer
        Dim multiTask As clsDPTask
        Dim multiTask2 As clsDPTask
        Dim tempDouble As Double
        Dim samplesRatio As Double

        '   Change all FAILs, generate a message, to allow specification.
        '   Adding this task is not a critical error, just continue with other inputs
        '       on failure.

        tempDouble = Me.TypicalSmoothingEquivalence(connection)
        samplesRatio = Me.SamplesToWeightsRatio(connection)
        ' Offered only while above the minimum input count. Columns whose raw input priority is
        ' Mandatory are never removed, here or in the multi-remove cases below.
        If Me.NumberOfInputs > Me.MinimumNumberOfInputs Then
            For Each taskColumn In Me.InputColumns
                '   Cannot remove as-mandatory inputs that come from the data collector (filters), 
                '       but mandatory evolutionary inputs are allowed to be removed.
                If taskColumn.RawInputPriority <> clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory Then

                    If Me.EvolveCanContinue(threadController, connection) = True Then
                        task = New clsDPTask(Me, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, EvolutionTypeEnum.InputReduction, "Remove " & taskColumn.DisplayName, True, connection)
                        If task.RemoveInput(CInt(taskColumn.ExperimentColumnID), connection) = True Then
                            '   This is a reduction; it's "sure" that the reduction set of parameter values will still be valid.
                            '   Don't need to check for validity.
                            If task.SetParametersToDefault_AdjustForNewInputs(samplesRatio, tempDouble, connection) = True Then
                                '   Unlike replace, we don't have to check for new filrst here.  We know for a fact that the total # of inputs after add is a valid option because:
                                '       1.  We know the input limits
                                '       1.  We know that the input list currently has a valid number of inputs.
                                '
                                '   However, check to ensure compatible with model filters.
                                If task.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) = True Then
                                    '   Does not add if not unique name.
                                    If task.Storage_AddIfUniqueVariation(tasksAdded, connection, , , m_Evolve_CurrentBestModelTaskID) = False Then
                                        success = False
                                        tempString = "Could not add remove-input variation: " & task.DisplayName
                                        task.ReleaseResources()
                                        Exit For
                                    End If
                                End If
                            Else
                                success = False
                                tempString = "Adjust defaults failed."
                            End If
                        Else
                            success = False
                            tempString = "Remove input failed for " & taskColumn.DisplayName
                        End If
                        task.ReleaseResources()
                    End If
                End If
            Next taskColumn

            '   MULTI-remove cases
            If Me.IsNeuralProcessing = True Then
                ' Multi-removal follows the model's input order, so it requires the model to
                ' report exactly as many inputs as the task. A mismatch is a failure, while a
                ' missing model or input list skips it silently.
                model = Me.ModelForTask(connection)

                If Not model Is Nothing Then
                    If Not model.Inputs(connection) Is Nothing Then
                        If model.Inputs(connection).Count = Me.NumberOfInputs(connection) Then

                            '   i.  Remove half
                            reduceChunk = CInt(model.Inputs(connection).Count / 2)
                            ' Needs more than 3 inputs; with 3 or fewer, the half variant is
                            ' skipped.
                            If model.Inputs(connection).Count > 3 Then
                                '   Otherwise, skip this special-case operation
                                multiTask = New clsDPTask(Me, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, EvolutionTypeEnum.InputReduction, "Remove half of " & model.Inputs(connection).Count & " Inputs", True, connection, , , , , SpecialCaseTypeEnum.ForceTryInputs)

                                For i = reduceChunk To model.Inputs(connection).Count - 1
                                    If model.Inputs(connection)(i).RawInputPriority <> clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory AndAlso multiTask.RemoveInput(model.Inputs(connection)(i).ExperimentColumnID, connection) = False Then
                                        success = False
                                        tempString = "Could not remove input on multi-remove."
                                    End If
                                Next i

                                ' The half variant is built even after an earlier failure, but it
                                ' is stored only while success is still True.
                                If success = True Then
                                    '   This is a reduction; it's "sure" that the reduction set of parameter values will still be valid.
                                    '   Don't need to check for validity.
                                    If multiTask.SetParametersToDefault_AdjustForNewInputs(samplesRatio, tempDouble, connection) = True Then
                                        '   Unlike replace, we don't have to check for new filrst here.  We know for a fact that the total # of inputs after add is a valid option because:
                                        '       1.  We know the input limits
                                        '       1.  We know that the input list currently has a valid number of inputs.
                                        '
                                        '   However, check to ensure compatible with model filters.
                                        If multiTask.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) = True Then
                                            '   Does not add if not unique name.
                                            If multiTask.Storage_AddIfUniqueVariation(tasksAdded, connection, , , m_Evolve_CurrentBestModelTaskID) = False Then
                                                success = False
                                                tempString = "Could not add remove-multi-input variation: " & multiTask.DisplayName
                                            End If
                                        End If
                                    Else
                                        success = False
                                        tempString = "Adjust defaults failed."
                                    End If
                                End If
                                multiTask.ReleaseResources()
                            End If


                            '   Even more reduction
                            Dim chunksPerIteration As Integer = 2
                            Dim chunkRemoveAmount As Integer = CInt(model.Inputs(connection).Count / 2 - 1)
                            If chunkRemoveAmount > 10 Then
                                chunkRemoveAmount = 10
                            End If

                            ' Each pass removes the tail from index i onward, one more input than
                            ' the pass before. With 20 inputs, i runs from 18 down to 10, giving 9
                            ' variants that remove 2 through 10 inputs. With 8 inputs, the last
                            ' pass is at i = 2, giving 5 variants that remove 2 through 6.
                            i = model.Inputs(connection).Count - 2
                            ' chunksPerIteration counts from 2 to 10, so the sequence is capped at
                            ' 9 variants. A failed pass, a cancel or i reaching 1 also ends it. If
                            ' a single-column removal above already failed, this loop never
                            ' starts.
                            Do While i > 1 AndAlso success = True AndAlso Me.EvolveCanContinue(threadController, connection) AndAlso chunksPerIteration <= 10
                                multiTask2 = New clsDPTask(Me, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, EvolutionTypeEnum.InputReduction, "Remove " & model.Inputs(connection).Count - i & " of " & model.Inputs(connection).Count & " Inputs", True, connection)
                                For tempInteger = i To model.Inputs(connection).Count - 1
                                    If model.Inputs(connection)(tempInteger).RawInputPriority <> clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory AndAlso multiTask2.RemoveInput(model.Inputs(connection)(tempInteger).ExperimentColumnID, connection) = False Then
                                        success = False
                                        tempString = "Could not remove input on multi-remove."
                                    End If
                                Next tempInteger

                                If success = True Then
                                    '   This is a reduction; it's "sure" that the reduction set of parameter values will still be valid.
                                    '   Don't need to check for validity.
                                    If multiTask2.SetParametersToDefault_AdjustForNewInputs(samplesRatio, tempDouble, connection) = True Then
                                        '   Unlike replace, we don't have to check for new filrst here.  We know for a fact that the total # of inputs after add is a valid option because:
                                        '       1.  We know the input limits
                                        '       1.  We know that the input list currently has a valid number of inputs.
                                        '
                                        '   However, check to ensure compatible with model filters.
                                        If multiTask2.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) = True Then
                                            '   Does not add if not unique name.
                                            If multiTask2.Storage_AddIfUniqueVariation(tasksAdded, connection, , , m_Evolve_CurrentBestModelTaskID) = False Then
                                                success = False
                                                tempString = "Could not add remove-multi-input variation: " & multiTask2.DisplayName
                                            End If
                                        End If
                                    Else
                                        success = False
                                        tempString = "Adjust defaults failed."
                                    End If
                                End If
                                multiTask2.ReleaseResources()
                                i -= 1
                                chunksPerIteration += 1
                            Loop
                        Else
                            success = False
                            tempString = "Stats model inputs do not equal task inputs."
                        End If
                    End If
                End If
            End If

        End If

        Me.GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), tempString)
        Return success
    End Function
    ''' <summary>
    ''' Neural tasks only. For each input in the AlternateVariation state, looks up the best-scoring
    ''' column of its improvement chain and offers a variant using it instead, unless it is the same
    ''' column or already an input. Unlike add and remove, parameters are not reset to defaults. A
    ''' failed ReplaceInput or filter check skips the variant without failing the run.
    ''' </summary>
    Protected Function Evolve_Inputs_Replace(ByVal inputColumnList As List(Of clsDPExperimentColumn), ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True
        Dim tempString As String = ""

        Dim tempInt As Integer
        Dim inputID As Integer

        Dim taskColumn As clsDPTaskColumn
        Dim currentBest As Integer
        Dim task As clsDPTask
        Dim testTaskColumn As clsDPTaskColumn
        Dim nonTestingExperimentColumnID As Integer
        Dim tempBestSampleScore As Double

        '   Change all FAILs, generate a message, to allow specification.
        '   Adding this task is not a critical error, just continue with other inputs
        '       on failure.

        If Me.IsNeuralProcessing = True Then
            For Each taskColumn In Me.InputColumns
                '   ***PLEASE UPDATE SAME CODE IN CLSDPTASKMATH.CONTRIBUTION_LUT_DATA!!!
                '   A number of the testing ImprovementChainStates take place within the
                '       Input Generator.  However, partial insertions are processed by this method.
                '   Therefore, the only one left here is "AlternateVariation".

                If taskColumn.ImprovementChainState = clsDPExperimentColumn.ImprovementChainStateEnum.AlternateVariation Then
                    If Me.EvolveCanContinue(threadController, connection) = True Then
                        '   The cancel variable hasn't been set yet

                        currentBest = taskColumn.ImprovementChainColumnID(, connection)
                        ' Reset before each lookup so a score from the previous column is never
                        ' carried over.
                        tempBestSampleScore = 0
                        inputID = modDPDatabase.Database_ExperimentColumnIDForBestImprovementChainScore(currentBest, tempBestSampleScore, connection)
                        ' 0 means no best column was found for the chain.
                        If inputID <> 0 Then
                            If inputID <> taskColumn.ExperimentColumnID Then
                                '   Does the best input already exist?
                                '       Don't add twice.
                                nonTestingExperimentColumnID = CInt(inputID)

                                Dim testTaskColumnFound As Boolean = False
                                ' Scans every input; any match is enough to skip the replacement.
                                For Each testTaskColumn In Me.InputColumns
                                    If testTaskColumn.ExperimentColumnID = nonTestingExperimentColumnID Then
                                        testTaskColumnFound = True
                                    End If
                                Next testTaskColumn
                                If testTaskColumnFound = False Then
                                    task = New clsDPTask(Me, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, EvolutionTypeEnum.InputReplacement, "Replace " & taskColumn.DisplayName, True, connection)

                                    Dim replaceSuccessful As Boolean = task.ReplaceInput(taskColumn, CInt(inputID), connection)
                                    If replaceSuccessful = True Then
                                        If task.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) = True Then
                                            'Does not add if not unique name.
                                            If task.Storage_AddIfUniqueVariation(tasksAdded, connection, , , m_Evolve_CurrentBestModelTaskID) = False Then
                                                success = False
                                                tempString = "Could not add input-simplification variation: " & task.DisplayName
                                                task.ReleaseResources()
                                                Exit For
                                            End If
                                        End If
                                    End If
                                    task.ReleaseResources()
                                End If
                            End If
                        End If
                    End If
                End If
            Next taskColumn
        End If

        Me.GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), tempString)
        Return success
    End Function

#End Region
#End Region

End Class
