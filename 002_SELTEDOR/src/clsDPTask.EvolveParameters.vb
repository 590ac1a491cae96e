Option Explicit On
Imports System.ServiceModel
Imports System.Math
Imports System.Threading.Tasks
Imports System.Threading
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports NeuralServerInterfaces
Imports NSDataProcessing
Imports System.Collections.Generic

Partial Friend Class clsDPTask
  Inherits clsDPObject


#Region "Member Variables"

  ' state variables

#End Region ' member variables

#Region " Evolution Methods "

  ''' <summary>
  ''' Try evolving parameters
  ''' </summary>
  ''' <param name="threadController">thread controller</param>
  ''' <param name="tasksAdded">number of tasks added</param>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True on success, False on failure</returns>
  ''' <remarks></remarks>
  Protected Function Evolve_Parameters(
          threadController As clsDPThreadController,
  Optional ByRef tasksAdded As Integer = 0,
  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing
      ) As Boolean

    Dim success As Boolean = True
    Dim failReason As String = ""
    Dim variationAdded As Boolean = False
    Dim variationFailed As Boolean = False

    ' This runs once. Exit Do jumps to the shared fail message and return.
    Do

      ' No evolvable state is not a failure, so success stays True.
      If Not CanEvolveParameters(connection) Then Exit Do
      If Not Storage_LoadParameters(connection) Then
        success = False
        failReason = "Could not load parameters."
        Exit Do
      End If

      ' # determine if there are evolvable parameters and no unevaluated parameter-evolution tasks
      '   -do not allow additional variations of parameters until all variations
      '   are tested.
      Dim canEvolve As Boolean = False
      ' This first pass only checks whether any parameter can be evolved at all.
      For Each parameter As clsDPTaskParameter In m_Parameters
        If Not ParameterCanBeEvolved(parameter, connection, False) Then Continue For

        canEvolve = True
        Exit For
      Next parameter
      If canEvolve Then
        Dim queryString = QueryStringForUnevaluatedEvolvedParameterTasks(ID, TaskVariationKey(False, connection))
        If Not queryString = "" Then
          If g_DBAccess.QueryHasData(queryString, connection, True, success, Nothing) Then
            ' # unevaluated parameter-evolution tasks exist
            canEvolve = False
          End If
        Else
          ' An empty query string means the check could not be built, and that counts as failure.
          success = False
        End If
      End If

      If success Then
        If Not canEvolve Then
          ' # do not create additional parameter variations until all are evaluated.
          '   -this helps to prevent memory overloads.
          Exit Do
        End If

      Else
        Exit Do
      End If

      For Each parameter As clsDPTaskParameter In m_Parameters
        If Not ParameterCanBeEvolved(parameter, connection, False) Then Continue For
        ' Once evolution must stop, the remaining parameters are passed over without work.
        If Not EvolveCanContinue(threadController, connection) Then Continue For

        ' The bounds depend on the current number of inputs.
        Dim minValue = parameter.MinimumValue(NumberOfInputs(Nothing), connection)
        Dim maxValue = parameter.MaximumValue(NumberOfInputs(Nothing), connection)

        ' can this value really be varied?
        If minValue = maxValue Then Continue For

        If parameter.ParameterType(Nothing) = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue Then
          ' # enum - create an entry for each enum value
          Dim value As Integer = CInt(ParameterValue(parameter.ProcessingDefinitionParameterID(connection), -1, connection))
          ' Every enum value in range other than the current one becomes its own variation. For
          ' example, range 0 to 3 with current value 1 tries 0, 2 and 3. A failed value does not
          ' stop the remaining ones.
          For enumValue As Integer = CInt(minValue) To CInt(maxValue)
            If Not enumValue = value Then
              If Not Evolve_Parameters_TryVariation(parameter.ProcessingDefinitionParameterID(connection), enumValue, parameter.VaryParameter(Nothing), tasksAdded, connection) Then
                success = False
                failReason = "Try variation failed(3)."
              End If
            End If
          Next enumValue
          Continue For
        End If

        ' # has the processing definition parameter changed to a fixed value while this
        ' # parameter was being evolved?
        If parameter.Name(Nothing) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.ProportionOfNumberOfEstimatedParameters_SmoothingParameters_PCA) OrElse
           parameter.Name(Nothing) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.ProportionOfNumberOfEstimatedParameters_SmoothingParameters_Temporal) Then
          ' v1.1.2(2188) adjust for until capped
          maxValue = NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, Nothing, connection, 0) * 0.5
        End If

        ' find nearest parameter variations
        Dim nearestLowerValue As Double = Double.MaxValue
        Dim nearestLowerValueIsEvolving As Boolean = False
        Dim nearestHigherValue As Double = Double.MinValue
        Dim nearestHigherValueIsEvolving As Boolean = False
        ' A failed neighbour lookup skips this parameter.
        If Not success Then variationFailed = True
        success = Evolve_DetermineNearestParameterVariations(parameter.ProcessingDefinitionParameterID(connection), nearestLowerValue, nearestLowerValueIsEvolving, nearestHigherValue, nearestHigherValueIsEvolving, connection)
        If Not success Then Continue For

        ' # try higher value
        If nearestHigherValue = Double.MinValue Then
          If parameter.Value < maxValue Then
            Dim newValue = parameter.Value
            If parameter.ValueStep(Nothing) = 0 Then
              newValue *= 2
            Else
              newValue += parameter.ValueStep(Nothing)
            End If
            If newValue > maxValue Then newValue = maxValue
            ' Capping at maxValue can leave the value unchanged. This check stops a duplicate of
            ' the current value from being stored.
            If newValue >= parameter.Value + MINIMUM_EVOLVE_DOUBLE_VARIATION Then
              If Not Evolve_Parameters_TryVariation(parameter.ProcessingDefinitionParameterID(connection), newValue, parameter.VaryParameter(Nothing), tasksAdded, connection) Then
                success = False
                failReason = "Try variation failed(1)."
              End If
            End If
          End If
        ElseIf nearestHigherValueIsEvolving Then
          ' A neighbour value above exists and is still evolving, so try halfway. For example, 10
          ' and 20 give 15. For integers, 10 and 11 give 10.5, which rounds up to 11. That fails
          ' the 0.001 gap check, so neighbouring integers are not tried again.
          Dim newValue = (parameter.Value + nearestHigherValue) / 2
          If parameter.ParameterType(Nothing) = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer Then
            newValue = Ceiling(newValue)
          End If
          ' # only re-try the task if it failed because it was already tested, not because the value
          ' # was the closest value to the current value
          If newValue <= nearestHigherValue - MINIMUM_EVOLVE_DOUBLE_VARIATION AndAlso
               newValue >= parameter.Value + MINIMUM_EVOLVE_DOUBLE_VARIATION Then
            If Not Evolve_Parameters_TryVariation(parameter.ProcessingDefinitionParameterID(connection), newValue, parameter.VaryParameter(Nothing), tasksAdded, connection) Then
              success = False
              failReason = "Try variation failed(2)."
            End If
          End If
        End If

        ' A failure on the higher side skips the lower side for this parameter.
        If Not success Then Continue For

        ' # try lower value
        If nearestLowerValue = Double.MaxValue Then
          If parameter.Value > minValue Then
            Dim newValue = parameter.Value
            If parameter.ValueStep(Nothing) = 0 Then
              newValue /= 2
            Else
              newValue -= parameter.ValueStep(Nothing)
            End If
            If parameter.ParameterType(Nothing) = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer Then
              newValue = Floor(newValue)
            End If
            If newValue < minValue Then newValue = minValue
            If newValue <= parameter.Value - MINIMUM_EVOLVE_DOUBLE_VARIATION Then
              If Not Evolve_Parameters_TryVariation(parameter.ProcessingDefinitionParameterID(connection), newValue, parameter.VaryParameter(Nothing), tasksAdded, connection) Then
                success = False
                failReason = "Try variation failed(3)."
              End If
            End If
          End If
        ElseIf nearestLowerValueIsEvolving Then
          ' Halfway toward the lower neighbour. For example, 10 and 4 give 7. For integers, 10 and
          ' 9 give 9.5, which rounds down to 9. That fails the gap check, so nothing is added.
          Dim newValue = (parameter.Value + nearestLowerValue) / 2
          If parameter.ParameterType(Nothing) = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer Then
            newValue = Floor(newValue)
          End If
          ' # only re-try the task if it failed because it was already tested, not because the value
          ' # was the closest value to the current value
          If newValue >= nearestLowerValue + MINIMUM_EVOLVE_DOUBLE_VARIATION AndAlso
                      newValue <= parameter.Value - MINIMUM_EVOLVE_DOUBLE_VARIATION Then
            If Not Evolve_Parameters_TryVariation(parameter.ProcessingDefinitionParameterID(connection), newValue, parameter.VaryParameter(Nothing), tasksAdded, connection) Then
              success = False
              failReason = "Try variation failed(4)."
            End If
          End If
        End If

        If Not success Then Continue For

        variationAdded = True

      Next parameter
      If variationFailed Then success = False

    Loop While False

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), failReason)

    Return success

  End Function

  ''' <summary>
  ''' Try evolving a explicit parameter variation
  ''' </summary>
  ''' <param name="processingDefinitionParameterID">processing definition parameter id</param>
  ''' <param name="newValue">new patameter value</param>
  ''' <param name="variationPriority">priority of variation</param>
  ''' <param name="tasksAdded">number of tasks added</param>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True on success, False on failure</returns>
  ''' <remarks></remarks>
  Protected Function Evolve_Parameters_TryVariation(
          processingDefinitionParameterID As Integer,
          newValue As Double,
          variationPriority As clsDPProcessingListItemParameter.VaryParameterPriorityEnum,
  Optional ByRef tasksAdded As Integer = 0,
  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing
      ) As Boolean

    Dim success As Boolean = True

    ' The new task is a sibling copy of this task, labelled with the parameter being varied.
    Dim newTask As New clsDPTask(Me,
                                 CopyReasonEnum.CreateSeedFromSibling,
                                 EvolutionTypeEnum.Parameters,
                                 "Vary " & ParameterName(processingDefinitionParameterID, connection),
                                 True, connection, True, False, Nothing, Nothing, SpecialCaseTypeEnum.None, 0)

    Dim previousPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum
    Dim previousValue = newTask.ParameterValue(processingDefinitionParameterID, 0, connection)
    ' A failed set keeps the task from being stored below, but it is still released at the end.
    If Not newTask.SetParameterValue(processingDefinitionParameterID, newValue, connection) Then
      success = False
    End If

    ' Read after the new value is set, so this is the priority of the varied task. If it is
    ' Unused, nothing is stored, and the call still reports success if the value was set.
    previousPriority = newTask.ConditionalProcessingPriority(connection)
    If Not previousPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Unused Then
      ' # adjust priority if necessary
      If previousPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High Then
        If variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_LowPriority Then
          ' # explicit variation is being done on a low priority parameter
          ' # use regular priority to test the result without compromising the precision of the result.
          variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority
        ElseIf variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority Then
          ' # explicit variation is being done on a regular priority parameter
          ' # use highest priority to test the result without compromising the precision of the result.
          variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_HighPriority
        End If
      ElseIf previousPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low Then
        If variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_HighPriority Then
          ' # explicit variation is being done on a high priority parameter
          ' # use regular priority to test the result without compromising the precision of the result.
          variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority
        ElseIf variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_RegularPriority Then
          ' # explicit variation is being done on a regular priority parameter
          ' # use lowest priority to test the result without compromising the precision of the result.
          variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_LowPriority
        End If
      End If
      ' Only High or Low change the copied priority. Regular leaves it as copied.
      If variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_HighPriority Then
        If Not newTask.IncreasePriority(connection) Then success = False
      ElseIf variationPriority = clsDPProcessingListItemParameter.VaryParameterPriorityEnum.Vary_LowPriority Then
        If Not newTask.DecreasePriority(connection) Then success = False
      End If

      ' Layer defaults for the new learning rule are loaded before the uniqueness check, so the
      ' stored variation includes them.
      If success AndAlso IsNeuralProcessing(connection) AndAlso
         ParameterName(processingDefinitionParameterID, connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule) Then
        ' # load the learning-rule parameter layer routine default parameters into the task
        If Not newTask.HandleLearningRuleChange(connection) Then success = False

      End If

      ' Tasks outside the experiment filters are dropped without counting as failure. tasksAdded
      ' is passed ByRef, so the count builds up across calls.
      If success AndAlso newTask.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) Then
        If Not newTask.Storage_AddIfUniqueVariation(tasksAdded, connection, 0, False, m_Evolve_CurrentBestModelTaskID) Then
          success = False
        End If
      End If
    End If

    ' Released on every path, including failure.
    newTask.ReleaseResources()

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod())

    Return success

  End Function

  ''' <summary>
  ''' Try evolving sample variations
  ''' </summary>
  ''' <param name="threadController">thread controller</param>
  ''' <param name="tasksAdded">number of tasks added</param>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True on success, False on failure</returns>
  ''' <remarks></remarks>
  Private Function Evolve_Samples(
          threadController As clsDPThreadController,
  Optional ByRef tasksAdded As Integer = 0,
  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing
      ) As Boolean

    Dim success As Boolean = True
    Dim failReason As String = ""

    ' Only neural tasks are considered. Other tasks return True with nothing added.
    If IsNeuralProcessing(connection) Then

      If Storage_LoadExperiment(False, connection, False) Then

        ' # Only look for single subtask samples sets from tasks
        For Each outputColumn In m_OutputColumnsFromAllSubtasks
          ' After a failure, the remaining columns are passed over.
          If Not success Then Continue For
          ' Only single-subtask columns, numbered 0, are compared.
          If Not outputColumn.SubtaskNumber = 0 Then Continue For
          If Not EvolveCanContinue(threadController, connection) Then Continue For

          Dim samples As Double = 0
          ' samples is filled in by the call. An empty table name means there is nothing to
          ' compare.
          Dim sourceTableName = outputColumn.Statistics_SamplesQuery(samples, clsDPDataAllocation.DataAllocationSetEnum.Testing, connection)

          If sourceTableName = "" Then Continue For
          ' Columns with zero samples are skipped. This also keeps the division below from
          ' dividing by zero.
          If Not samples > 0 Then Continue For

          Dim tableQuery As String = clsDPExperimentColumn.QueryStringForSamplesEvolution(m_ExperimentID, outputColumn.ColumnName(connection), m_ModelPartialIndex, 100)

          If tableQuery = "" Then Continue For

          ' # get the table wrapper object
          Dim tableWrapper = g_DBAccess.GetDataSetWrapper(tableQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

          If tableWrapper Is Nothing Then
            success = False
            failReason = "Could not get column wrapper."

          Else

            ' Exceptions in the scan are caught below and mark the method failed.
            Try

              Dim betterTaskID As Integer = 0
              Dim betterTask As clsDPTask = Nothing
              ' The threshold starts at this task's own sample count, so only strictly fewer
              ' samples qualify. The loop keeps the lowest count found.
              Dim betterTaskSamples As Double = samples

              Do While Not tableWrapper.EOF AndAlso success

                Dim columnWrapper As New clsDPExperimentColumn(tableWrapper)

                ' # will the DatabaseID and CurrentID be the same? It should be, because this
                ' # is a model input. The best results will be seen using models from the same
                ' # experiment
                If Not columnWrapper.ID = outputColumn.ExperimentColumnID Then
                  Dim projectDataTable = Database_ProjectDataTableForID(columnWrapper.ProjectDataTableID, connection)
                  ' Tables that have been garbage collected are no longer available to read.
                  If (Not projectDataTable Is Nothing) AndAlso (Not projectDataTable.State = clsDPProjectDataTable.DataTableStateEnum.GarbageCollected) Then
                    ' The full table name is the prefix from the samples query joined with the
                    ' project table name.
                    Dim columnTableName = sourceTableName & projectDataTable.TableName

                    ' # get the samples and compare them
                    Dim columnSamples As Double = g_DBAccess.GetSingleValueAsDouble(columnTableName, connection, samples, 60, True, "", True, False, "")
                    If columnSamples < betterTaskSamples Then
                      Dim newTask = Database_TaskForID(columnWrapper.SourceTaskID, connection)
                      ' Only neural tasks from this same experiment are taken as donors.
                      If (Not newTask Is Nothing) AndAlso newTask.IsNeuralProcessing(Nothing) AndAlso newTask.ExperimentID(False, Nothing) = m_ExperimentID Then
                        betterTaskID = newTask.ID
                        betterTask = newTask
                        betterTaskSamples = columnSamples
                      End If
                    End If
                  End If
                End If

                tableWrapper.MoveNext()

              Loop

              If betterTaskID > 0 Then
                ' # use the task with the fewest samples from the column table
                Dim percentImprovement = 1.0 - betterTaskSamples / samples
                If percentImprovement >= 0.1 Then
                  If Not Evolve_Samples_FromTask(betterTask, percentImprovement, tasksAdded, connection) Then
                    success = False
                    failReason = "Evolve_Samples_FromTaskID failed."
                  End If
                End If
              End If

            Catch ex As Exception
              success = False
              failReason = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod(), "", "")

            Finally
              ' The wrapper is closed even after an exception.
              tableWrapper.Close()
              tableWrapper = Nothing

            End Try

          End If

        Next outputColumn

      End If

    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), failReason)

    Return success

  End Function

  ''' <summary>
  ''' Try evolving a sample variation from another better task
  ''' </summary>
  ''' <param name="betterTask">better task to draw input from</param>
  ''' <param name="percentImprovement">percent input improvement</param>
  ''' <param name="tasksAdded">number of tasks added</param>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True on success, False on failure</returns>
  ''' <remarks></remarks>
  Private Function Evolve_Samples_FromTask(
          betterTask As clsDPTask,
  Optional percentImprovement As Double = 0,
  Optional ByRef tasksAdded As Integer = 0,
  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing
          ) As Boolean

    Dim success As Boolean = True
    Dim failReason As String = ""

    Dim newTaskDesc As String
    Dim newTask As clsDPTask

    ' Both ratios come from this task and are read before the copy is made. They are used to
    ' rebalance defaults for the extra inputs.
    Dim typicalSmoothingEquivalenceValue = TypicalSmoothingEquivalence(connection)
    Dim samplesToWeightsRatioValue = SamplesToWeightsRatio(connection)

    ' # determine description
    newTaskDesc = ""
    ' A model number is preferred over the display name in the description.
    Dim model = Database_ModelForTaskID(betterTask.ID, 0, Nothing)
    If (Not model Is Nothing) Then
      newTaskDesc = "Combine Model #" & model.LocalModelNumber
    Else
      newTaskDesc = "Combine " & betterTask.DisplayName(Nothing)
    End If
    ' P1 shows the fraction as a percentage with one decimal, so 0.253 shows as about 25.3%.
    If percentImprovement > 0 Then newTaskDesc &= " (+" & percentImprovement.ToString("P1") & ")"

    ' # create the task
    newTask = New clsDPTask(Me,
                            CopyReasonEnum.CreateSeedFromSibling,
                            EvolutionTypeEnum.SampleBased,
                            newTaskDesc,
                            True, connection, False, False, Nothing, Nothing, SpecialCaseTypeEnum.None, percentImprovement)

    ' copy the new input variable(s)
    Dim inputsAdded As Integer = 0
    For Each inputColumn In betterTask.InputColumns(connection)
      ' # only add inputs that are not already present
      If InputIDIsUsed(inputColumn.ExperimentColumnID, connection) Then Continue For

      ' A failed add marks failure, but the other inputs are still tried.
      If newTask.AddInput(inputColumn.ExperimentColumn(connection), connection) Then
        inputsAdded += 1
      Else
        success = False
        failReason = "Could not add input."
      End If
    Next inputColumn

    ' With no new inputs, nothing is stored and the result stays True.
    If success AndAlso inputsAdded > 0 Then
      ' This gives, for example, "Combine 2 Inputs From Model #7 (+25.0%)", which replaces the
      ' description given at construction.
      newTaskDesc = "Combine " & inputsAdded & " Input"
      If Not inputsAdded = 1 Then newTaskDesc &= "s"
      If Not (model Is Nothing) Then
        newTaskDesc &= " From Model #" & model.LocalModelNumber
      Else
        newTaskDesc &= " From " & betterTask.DisplayName(Nothing)
      End If
      If percentImprovement > 0 Then newTaskDesc &= " (+" & percentImprovement.ToString("P1") & ")"
      newTask.EvolutionDescription = newTaskDesc

      ' # adjust the defaults in the new task for balance
      If Not newTask.SetParametersToDefault_AdjustForNewInputs(samplesToWeightsRatioValue, typicalSmoothingEquivalenceValue, connection) Then
        success = False
        failReason = "Adjust defaults failed."
      Else
        ' # insert this column into the database if it is unique
        If newTask.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) Then
          If Not newTask.Storage_AddIfUniqueVariation(tasksAdded, connection, 0, False, m_Evolve_CurrentBestModelTaskID) Then
            success = False
            failReason = "Could not add add-input variation: " & newTask.DisplayName(Nothing)
          End If
        End If
      End If
    End If

    newTask.ReleaseResources()

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), failReason)

    Return success

  End Function

  ''' <summary>
  ''' Try evolving a sample variation from another task given it's ID
  ''' </summary>
  ''' <param name="taskID">better task ID to draw input from</param>
  ''' <param name="percentImprovement">percent input improvement</param>
  ''' <param name="tasksAdded">number of tasks added</param>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True on success, False on failure</returns>
  ''' <remarks></remarks>
  Private Function Evolve_Samples_FromTaskID(
          taskID As Integer,
  Optional percentImprovement As Double = 0,
  Optional ByRef tasksAdded As Integer = 0,
  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing
          ) As Boolean

    Dim success As Boolean = True

    ' # get the better task
    Dim betterTask = Database_TaskForID(taskID, Nothing)

    If Not betterTask Is Nothing Then

      success = Evolve_Samples_FromTask(betterTask, percentImprovement, tasksAdded, connection)

    Else
      success = False
    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod())

    Return success

  End Function

  ''' <summary>
  ''' Try evolving topology
  ''' </summary>
  ''' <param name="threadController">thread controller</param>
  ''' <param name="tasksAdded">number of tasks added</param>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True on success, False on failure</returns>
  ''' <remarks></remarks>
  Private Function Evolve_Topology(
          threadController As clsDPThreadController,
  Optional ByRef tasksAdded As Integer = 0,
  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing
          ) As Boolean

    ' # look through each processing list
    ' #   for each list item,
    ' #     do the inputs used by the list item's topology = this task's inputs?
    ' #       do the outputs required by the list item's topology = this tasks's predictees?
    ' #         is the processing definition for this topology != the processing definition for this task?
    ' #           create a new processing definition
    ' #           create a new task with same inputs and desired outputs but different processing definition parameters

    Dim success As Boolean = True
    Dim failReason As String = ""

    If IsNeuralProcessing(connection) Then

      If Storage_LoadExperiment(False, connection, False) Then
        ' This only runs with a processing list that is current. Otherwise the method returns True
        ' with nothing added.
        If m_Experiment.ProcessingListID > 0 AndAlso Not m_Experiment.ProcessingListRequiresUpdate(False, connection) Then

          ' # check to see if this new variation is valid
          Dim inputExperimentColumns As New List(Of clsDPExperimentColumn)
          Dim predictees As New List(Of clsDPExperimentColumn)
          For Each colWrapper In InputColumns(connection)
            inputExperimentColumns.Add(colWrapper.ExperimentColumn(Nothing))
          Next colWrapper
          For Each colWrapper In DesiredColumns(connection)
            predictees.Add(colWrapper.ExperimentColumn(Nothing))
          Next colWrapper

          Dim queryString As String = clsDPProcessingListItem.QueryStringForListID_NeuralOnly(m_Experiment.ProcessingListID)

          If Not queryString = "" Then
            Dim listDataset = g_DBAccess.GetDataSetWrapper(queryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not listDataset Is Nothing Then
              Try
                ' The loop stops on the first failure or when evolution must stop.
                Do While Not listDataset.EOF AndAlso success AndAlso EvolveCanContinue(threadController, connection)
                  Dim listItem As New clsDPProcessingListItem(listDataset)

                  If listItem.ProcessingDefinition(connection) Is Nothing Then
                    GoTo TryNextListItem
                  End If

                  Dim listDefinition = listItem.ProcessingDefinition(connection)

                  ' The same definition as this task would not be a topology change.
                  If listDefinition.ID = m_ProcessingDefinitionID Then
                    GoTo TryNextListItem
                  End If

                  ' Only definitions that can take this task's inputs are tried.
                  If listDefinition.CanUseInputs(inputExperimentColumns, False, False, connection) Then

                    ' # create the task in topology vary mode
                    Dim newTask As New clsDPTask(Me,
                                                 CopyReasonEnum.CreateSeedFromSibling,
                                                 EvolutionTypeEnum.Topology,
                                                 "Vary Topology",
                                                 True, connection, False, False,
                                                 listItem,
                                                 m_Experiment.ConditionInformation(False, connection),
                                                 SpecialCaseTypeEnum.None, 0)

                    If newTask.IsValidUnderExperimentFilters(m_Experiment.PreprocessingLevel, m_Experiment.NeuralProcessingLevel, m_Experiment.TemporalProcessingLevel, connection) Then
                      ' # Add to database if this is a unique variation
                      If Not newTask.Storage_AddIfUniqueVariation(tasksAdded, connection, 0, False, m_Evolve_CurrentBestModelTaskID) Then
                        success = False
                        failReason = "Storage_AddIfUniqueVariation failed."
                      End If
                    End If
                    newTask.ReleaseResources()

                  End If

' Items skipped by GoTo land here, so the cursor still moves on. Without MoveNext the loop would
' read the same item forever.
TryNextListItem:
                  listDataset.MoveNext()

                Loop

              Catch ex As Exception
                success = False
                failReason = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodInfo.GetCurrentMethod, "", "")

              Finally
                listDataset.Close()
                listDataset = Nothing

              End Try

            Else
              success = False
              failReason = "Could not access list items: " & g_DBAccess.GetLastError("")
            End If

          Else
            success = False
            failReason = "Could not create listItemQuery."
          End If

        End If
      End If

    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), failReason)

    Return success

  End Function

#End Region ' evolution methods

#Region "Input Columns"

  ''' <summary>
  ''' Remove an input from this task
  ''' </summary>
  ''' <param name="inputExperimentColumnID">experiment column id</param>
  ''' <param name="connection">optional connection, can be Nothing</param>
  ''' <returns>True if success, False otherwise </returns>
  ''' <remarks></remarks>
  Public Function RemoveInput(
          inputExperimentColumnID As Integer,
  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing
      ) As Boolean
    Dim success As Boolean = True
    Dim failReason As String = ""
    Dim inputFound As Boolean

    inputFound = False
    For Each inputColumn In m_InputColumns
      If inputColumn.ExperimentColumnID = inputExperimentColumnID Then
        inputFound = True
        ' Exit For must follow Remove at once. Going on with the For Each after changing the List
        ' would throw InvalidOperationException. Only the first matching input is removed.
        m_InputColumns.Remove(inputColumn)
        Exit For
      End If
    Next inputColumn

    If inputFound Then
      ' The display name is rebuilt only if one was already set.
      If Not m_DisplayName = "" Then
        If Not UpdateDisplayName(connection) Then
          success = False
          failReason = "UpdateDisplayName failed."
        End If
      End If
    Else
      ' Asking to remove an input that is not present counts as failure.
      success = False
      failReason = "Input for experiment column #" & inputExperimentColumnID & " not found."
    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod(), failReason)

    Return success

  End Function

  ''' <summary>
  ''' Replace an input with another input
  ''' </summary>
  ''' <param name="taskInput">task input to be replaced</param>
  ''' <param name="newInputID">ID of new task input</param>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True if success, False otherwise</returns>
  ''' <remarks></remarks>
  Public Function ReplaceInput(taskInput As clsDPTaskColumn, newInputID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean = True
    Dim foundInput As Boolean

    foundInput = False
    For Each inp In m_InputColumns
      ' Only the first matching input is replaced.
      If inp.ExperimentColumnID = taskInput.ExperimentColumnID Then
        success = inp.SetExperimentColumnID(newInputID, connection)
        foundInput = True
        Exit For
      End If
    Next inp

    ' If no matching input is found, the result is False.
    If success AndAlso foundInput Then
      If Not m_DisplayName = "" Then success = UpdateDisplayName(connection)
    Else
      success = False
    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod)

    Return success

  End Function

#End Region ' inputs

#Region "Work Units"

  ''' <summary>
  ''' Generate work units for the task
  ''' </summary>
  ''' <param name="connection">optional connection</param>
  ''' <returns>True on success, False on failure</returns>
  ''' <remarks></remarks>
  Public Function GenerateWorkUnits(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True

    ' The return value reflects only the task state. Work unit creation is not checked. First pass
    ' with multiple passes makes one unit per subtask, numbered 1 to N; for example, N = 3 gives
    ' 1, 2 and 3. Otherwise a single unit is made with subtask 0.
    If m_TaskState = TaskStateEnum.Generated_FirstPass Then
      If NeedMultiplePasses(connection) Then
        For subtaskNumber As Integer = 1 To DataAllocation(connection).NumberOfFirstPassSubtasksNeeded
          Dim workUnit As New clsDPWorkUnit(Me, subtaskNumber, False, connection)
          workUnit.ReleaseResources()
        Next subtaskNumber
      Else
        Dim workUnit As New clsDPWorkUnit(Me, 0, False, connection)
        workUnit.ReleaseResources()
      End If
    ElseIf m_TaskState = TaskStateEnum.Generated_SecondPass Then
      Dim workUnit As New clsDPWorkUnit(Me, 0, False, connection)
      workUnit.ReleaseResources()
    Else
      ' Any other state cannot produce work units.
      success = False
    End If

    Return success

  End Function

#End Region ' work units

#Region "Task Completion"

  ''' <summary>
  ''' Post task completion tasks - do this after the finalization task is completed and evaluates successfully
  ''' </summary>
  ''' <param name="connection">optional connection, can be Nothing</param>
  ''' <returns>true on success, false on failure</returns>
  ''' <remarks></remarks>
  Public Function HandleTaskCompletion(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim success As Boolean = True
    Dim failReason As String = ""

    ' # if this task belongs to projection experiment,
    ' #   update the best overall model flags for every experiment that uses model
    If m_ExperimentID = 0 AndAlso IsModel(connection) Then
      If Not CopyModelStatisticsToSourceTask(connection) Then
        success = False
        failReason = "CopyModelStatisticsToSourceTask failed."
      End If
    End If

    ' # lock the task so this call to update doesn't interfere with other updates
    If Storage_RequestRecordLockAndRefresh(connection) Then

      Try

        ' The score is updated before the state becomes Completed.
        If Not UpdateImprovementOutputScore(True, connection, True, False) Then
          success = False
          failReason = "UpdateImprovementOutputScore failed."
        End If
        ' Clearing the flag lets the new score be propagated again.
        m_ScorePropagated = False

        ' # set the completed state
        If Not SetTaskState(TaskStateEnum.Completed, connection, True) Then
          success = False
          failReason = "Set task state failed."
        End If

        ' # handle the change
        If Not HandleChange(connection) Then success = False

      Catch ex As Exception
        ' The exception text is not kept in failReason.
        success = False
      Finally
        ' The lock is released on every path, including exceptions.
        Storage_ReleaseRecordLock(connection)
      End Try

    Else
      success = False

    End If

    ' v1.1.1(1806) # if this is the source task used for new best-models, update the flags
    If (m_IsBestTaskForBestModelSourceTask OrElse
        m_IsBestTaskForTestingUnderusedInputs) AndAlso
        m_ExperimentID > 0 Then
      If Storage_LoadExperiment(False, Nothing, False) Then
        m_Experiment.ExpandTasks_UpdateBestOverallModelFlags(connection)
      End If
    End If

    GenerateFailMessage(success, System.Reflection.MethodInfo.GetCurrentMethod, failReason)

    Return success

  End Function

#End Region ' task completion

End Class
