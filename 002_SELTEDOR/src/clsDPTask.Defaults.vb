' Fills in default processing parameters for a task and builds its display name.
' SetParametersToDefault_HandleConditions marks each list item parameter as usable, then
' repeatedly prunes conditional alternates against a shared condition-information table. Between
' passes it derives the missing weight and samples-to-weights figures.
' SetParametersToDefault_InitialSmoothing and SetParametersToDefault_InitialWeights compute PNN
' smoothing and per-layer node counts from training rows, inputs and outputs, and write them
' through SetParameterValue. UpdateDisplayName loads the definition, columns and parameters,
' composes a name by task kind, and numbers it until it is unique in the experiment. All four
' functions report through a Boolean flag, and the first and last also turn exceptions into False.
Option Strict On
Imports PLUSManaged.Interfaces
Imports System.ServiceModel
Imports System.Reflection
Imports PLUSManaged

Imports System.Data.SqlClient

Partial Class clsDPTask
    Inherits clsDPObject
    Implements IComparable(Of clsDPTask)

#Region "DataMembers"

#End Region

#Region "Functions to set Default Parameters"

#Region "Never called, but may be part of the plan"

    ''' <summary>
    ''' Returns True only when every conditional parameter was decided within the pass limit, or
    ''' when no parameter has any condition. The caller's conditionInformation is both read and
    ''' extended, so values derived here remain in it afterwards.
    ''' </summary>
    Protected Function SetParametersToDefault_HandleConditions(ByVal listItem As clsDPProcessingListItem, ByRef conditionInformation As clsDPProcessingListItemParameter.ConditionInformationClass, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim fSuccess As Boolean = True

        ' A missing list item or a non-positive processing definition ID fails at once, before
        ' anything is loaded or marked.
        If listItem Is Nothing OrElse m_ProcessingDefinitionID <= 0 Then
            fSuccess = False
        Else
            'make sure that if we can that we all information are gathered from the DB into this object
            If m_Parameters Is Nothing OrElse m_Parameters.Count = 0 Then
                ' This work runs only while the task has no parameters. A populated m_Parameters
                ' makes the method return False without touching the list item.
                Try
                    ' If the definition fails to load, or conditionInformation is Nothing, the
                    ' method returns False through the matching Else branches further down.
                    If Storage_LoadProcessingDefinition(True, connection) = True Then

                        'now lets use the available condition information to set them
                        If conditionInformation IsNot Nothing Then
                            Dim haveAnyConditions As Boolean = False
                            Dim listItemParameter As clsDPProcessingListItemParameter
                            ' First pass: record in conditionInformation every information type
                            ' that any of the three condition slots refers to. Also mark every
                            ' parameter usable, so that same-name alternates can be pruned in the
                            ' passes below.
                            For Each listItemParameter In listItem.Parameters(connection)
                                If listItemParameter.Condition1Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
                                    conditionInformation.ValueNeeded(listItemParameter.Condition1Type) = True
                                    haveAnyConditions = True
                                End If
                                If listItemParameter.Condition2Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
                                    conditionInformation.ValueNeeded(listItemParameter.Condition2Type) = True
                                    haveAnyConditions = True
                                End If
                                If listItemParameter.Condition3Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
                                    conditionInformation.ValueNeeded(listItemParameter.Condition3Type) = True
                                    haveAnyConditions = True
                                End If

                                'For now, make all parameters available, thus will need to eliminate the alternates after
                                listItemParameter.m_UseForTask = True
                            Next listItemParameter

                            ' With no conditions at all, leaving the Try keeps fSuccess True.
                            ' Every parameter stays marked usable and the pruning passes never
                            ' run.
                            If Not haveAnyConditions Then
                                Exit Try
                            End If

                            'Set Condition Info values that we have data for
                            conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Inputs) = NumberOfInputs(connection)

                            ' Inputs and Outputs are always set from the task. Later steps read
                            ' them to bound the derived weight count.
                            conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Outputs) = NumberOfDesired(connection)


                            ' For neural processing, the weight count that matches the network
                            ' type is copied into the generic Weights slot: PNNWeights for PNN,
                            ' SVMWeights for SVM. Other types leave Weights as the caller supplied
                            ' it.
                            If IsNeuralProcessing(connection) Then
                                If conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.PNNWeights) AndAlso m_ProcessingDefinition.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN Then
                                    conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights) = conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.PNNWeights)
                                ElseIf conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SVMWeights) AndAlso m_ProcessingDefinition.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM Then
                                    conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights) = conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SVMWeights)
                                End If

                                'If we have Weight information, add the SamplesToWeights information if possible as it might be more appropriate
                                If conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights) AndAlso conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows) Then
                                    ' SamplesToWeights = TrainingRows / Weights. For example, 600
                                    ' rows and 200 weights give 3.0. A non-positive row count
                                    ' stores 0 and does not divide.
                                    If conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows) > 0 Then
                                        conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights) = CDbl(conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows)) / CDbl(conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights))
                                    Else
                                        conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights) = 0
                                    End If
                                End If

                            End If


                            'Try to find parameters until we get a parameter sets that has all parameters set, or we don't get any additional information in our 
                            'condition evaluation information table
                            Dim iterationLimit As Integer = 3
                            ' Up to three passes run. Each pass can add condition values, so a
                            ' parameter that was undecidable earlier may be decided in a later
                            ' pass. The loop also stops once fSuccess becomes False.
                            Dim iterationCount As Integer = 1
                            Dim completed As Boolean = False
                            Do While Not completed AndAlso iterationCount <= iterationLimit AndAlso fSuccess
                                ' These capture the values of the parameters chosen in this pass
                                ' for the samples-to-weights ratio, learning rule and output
                                ' function. They are reset on every pass and are only fed back
                                ' into conditionInformation when the pass is incomplete.
                                Dim initialValueGot As Double = 0

                                Dim learningRuleGot As clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum = clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum.Unset
                                Dim outputFunctionGot As clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum = clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum.Unset

                                ' The pass is assumed complete. Any usable parameter whose
                                ' conditions lack data clears this flag.
                                completed = True

                                For Each listItemParameter In listItem.Parameters(connection)
                                    ' A parameter already excluded, either by an unmet condition
                                    ' or by losing to a same-name alternate, is skipped entirely.
                                    If listItemParameter.m_UseForTask Then     'Only one alternate can be used. Thus delete the others in 2nd pass
                                        If listItemParameter.HaveCondition Then
                                            ' Data availability and outcome are tracked separately
                                            ' for the three slots. Because conditionsAreMet is
                                            ' tested first, one failing condition excludes the
                                            ' parameter even when the other slots still lack data.
                                            Dim conditionsHaveData As Boolean = True
                                            Dim conditionsAreMet As Boolean = True
                                            If listItemParameter.Condition1Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
                                                If Not conditionInformation.ValueAvailable(listItemParameter.Condition1Type) Then
                                                    conditionsHaveData = False
                                                Else
                                                    If Not conditionInformation.ConditionMet(listItemParameter.Condition1Type, listItemParameter.Condition1Value, connection) Then
                                                        conditionsAreMet = False
                                                    End If
                                                End If
                                            End If
                                            If listItemParameter.Condition2Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
                                                If Not conditionInformation.ValueAvailable(listItemParameter.Condition2Type) Then
                                                    conditionsHaveData = False
                                                Else
                                                    If Not conditionInformation.ConditionMet(listItemParameter.Condition2Type, listItemParameter.Condition2Value, connection) Then
                                                        conditionsAreMet = False
                                                    End If
                                                End If
                                            End If
                                            If listItemParameter.Condition3Type <> clsDPProcessingListItemParameter.ConditionTypeEnum.None Then
                                                If Not conditionInformation.ValueAvailable(listItemParameter.Condition3Type) Then
                                                    conditionsHaveData = False
                                                Else
                                                    If Not conditionInformation.ConditionMet(listItemParameter.Condition3Type, listItemParameter.Condition3Value, connection) Then
                                                        conditionsAreMet = False
                                                    End If
                                                End If
                                            End If

                                            ' Three outcomes: a known unmet condition excludes the
                                            ' parameter for good; missing data defers the decision
                                            ' to a later pass; all conditions met makes this
                                            ' parameter the winner for its name.
                                            If Not conditionsAreMet Then
                                                'parameter not meant to be used for this task
                                                listItemParameter.m_UseForTask = False
                                            ElseIf Not conditionsHaveData Then
                                                'we don't have enough data about conditions to know, so we will just try now and try later
                                                completed = False
                                            Else
                                                ' A parameter whose conditions all hold excludes
                                                ' every other still-usable parameter with the same
                                                ' name, whether conditional or not.
                                                For Each listItemParameterAlternate As clsDPProcessingListItemParameter In listItem.Parameters(connection)
                                                    If listItemParameterAlternate.m_UseForTask AndAlso listItemParameterAlternate IsNot listItemParameter AndAlso listItemParameterAlternate.Name(connection) = listItemParameter.Name(connection) Then
                                                        listItemParameterAlternate.m_UseForTask = False
                                                    End If
                                                Next
                                            End If
                                        Else
                                            ' An unconditional parameter excludes only other
                                            ' unconditional ones with the same name, so the
                                            ' earliest in list order wins among them. A
                                            ' conditional alternate with the same name can still
                                            ' displace it later through the loop above.
                                            For Each listItemParameterAlternate As clsDPProcessingListItemParameter In listItem.Parameters(connection)
                                                If listItemParameterAlternate.m_UseForTask AndAlso listItemParameterAlternate IsNot listItemParameter AndAlso Not listItemParameterAlternate.HaveCondition AndAlso listItemParameterAlternate.Name(connection) = listItemParameter.Name(connection) Then
                                                    listItemParameterAlternate.m_UseForTask = False
                                                End If
                                            Next
                                        End If

                                        'We made it through the task conditions, now we need to assign the value to the right area of the additional data so it is remembered for additional iteratations
                                        If listItemParameter.m_UseForTask Then
                                            ' Parameters are matched by comparing their names with
                                            ' the brief names of the processing-definition
                                            ' parameters. Only these three kinds are captured for
                                            ' the condition table.
                                            If listItemParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.SamplesToWeightsRatio) Then
                                                initialValueGot = listItemParameter.InitialValue
                                            ElseIf listItemParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule) Then
                                                ' InitialValue is stored as a number and cast
                                                ' directly to the enum, so it must hold a valid
                                                ' member value.
                                                learningRuleGot = CType(listItemParameter.InitialValue, clsDPProcessingDefinitionParameter.NeuralLearningRuleEnum)
                                            ElseIf listItemParameter.Name(connection) = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.OutputFunction) Then
                                                outputFunctionGot = CType(listItemParameter.InitialValue, clsDPProcessingDefinitionParameter.NeuralOutputFunctionEnum)
                                            End If
                                        End If
                                    End If
                                Next

                                ' Only an incomplete pass derives extra condition values. A
                                ' complete pass leaves conditionInformation unchanged and ends the
                                ' loop.
                                If Not completed Then

                                    'Some Extra Calcuations of Condition variables to make them available for some special cases important for initial values
                                    If (conditionInformation.ValueNeeded(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights) AndAlso Not conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights)) OrElse (conditionInformation.ValueNeeded(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights) AndAlso Not conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights)) Then
                                        ' This local stays 0 unless the ratio has to be estimated
                                        ' from training rows below. The weight adjustment further
                                        ' down relies on that.
                                        Dim TrainingRows As Integer = 0
                                        If conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights) Then
                                            initialValueGot = CDbl(conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights))
                                        Else
                                            initialValueGot = 0
                                        End If
                                        ' With no known ratio, it is estimated as three times the
                                        ' cube root of the training rows. For example, 1000 rows
                                        ' give 10 × 3 = 30. Having no row count, or a non-positive
                                        ' one, fails the whole method.
                                        If initialValueGot = 0 Then
                                            If conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows) Then
                                                TrainingRows = CInt(conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows))
                                                If TrainingRows > 0 Then
                                                    initialValueGot = (TrainingRows ^ (1 / 3)) * 3           'this prevents thousands of weights sometimes when there are few training rows. Increase the accuracy.
                                                Else
                                                    fSuccess = False
                                                End If
                                            Else
                                                fSuccess = False
                                            End If
                                        End If

                                        ' The weight count is rows divided by the ratio, rounded
                                        ' by CInt. For example, 1000 / 30 = 33.3 gives 33.
                                        If Not conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights) Then
                                            If conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows) AndAlso initialValueGot > 0 Then
                                                Dim Weights As Integer = CInt(conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.TrainingRows) / initialValueGot)
                                                ' Try to use the number of inputs and desired to put the number of Weights in a more reasonable range
                                                If conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Inputs) AndAlso conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Outputs) Then
                                                    Dim inputNumber As Integer = CInt(conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Inputs))
                                                    Dim desiredNumber As Integer = CInt(conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Outputs))

                                                    ' The lower bound uses one hidden layer the size of
                                                    ' the outputs: in·h + h + h·out. For example, 10
                                                    ' inputs and 2 outputs give 20 + 2 + 4 = 26. With 33
                                                    ' weights already, 33 is kept.
                                                    Dim hiddenNumber As Integer = desiredNumber
                                                    Dim AutoAssociativeWeights As Integer = inputNumber * hiddenNumber + hiddenNumber + hiddenNumber * desiredNumber
                                                    If AutoAssociativeWeights > Weights Then
                                                        'since we increased Weights, decrease SamplesToWeightRatio to compensate
                                                        Weights = AutoAssociativeWeights
                                                        ' The ratio is recomputed from the raised weight
                                                        ' count only when the rows were read in the
                                                        ' estimation step above. If the ratio came from
                                                        ' conditionInformation, it is left unchanged.
                                                        If TrainingRows > 0 Then
                                                            initialValueGot = TrainingRows / Weights
                                                        End If
                                                    End If
                                                End If
                                                conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.Weights) = Weights
                                            Else
                                                fSuccess = False
                                            End If
                                        End If

                                        ' The derived ratio is stored only when the table has none
                                        ' and the value is positive, so a value already in the
                                        ' table is never overwritten.
                                        If Not conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights) AndAlso initialValueGot > 0 Then
                                            'Add Passibly Sample to Weights
                                            conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.SamplesToWeights) = initialValueGot
                                        End If
                                    End If

                                    ' Fills the learning rule from the value chosen in this pass.
                                    ' If no LearningRule parameter was chosen, Unset is stored as
                                    ' its numeric value.
                                    If conditionInformation.ValueNeeded(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.LearningRule) AndAlso Not conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.LearningRule) Then
                                        conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.LearningRule) = CDbl(learningRuleGot)
                                    End If

                                    If conditionInformation.ValueNeeded(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.OutputFunction) AndAlso Not conditionInformation.ValueAvailable(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.OutputFunction) Then
                                        conditionInformation(clsDPProcessingListItemParameter.ConditionInformationClass.InformationTypeEnum.OutputFunction) = CDbl(outputFunctionGot)
                                    End If
                                End If

                                ' The counter advances even on a complete pass, but completed
                                ' alone then ends the loop.
                                iterationCount += 1
                            Loop

                            ' Parameters still undecided after three passes, or after an earlier
                            ' failure, make the result False. Any m_UseForTask flags already set
                            ' are kept.
                            If Not completed Then
                                'apparently we weren't able to finish all of the parameter assignments
                                fSuccess = False

                            End If
                        Else
                            fSuccess = False
                        End If
                    Else
                        fSuccess = False
                    End If

                Catch ex As Exception
                    ' Any exception returns False. Flags and conditionInformation entries changed
                    ' before the exception are not reverted.
                    fSuccess = False
                End Try
            Else
                fSuccess = False 'Apparently there are patameters, thus we have alreay done this once before
            End If
        End If

        Return fSuccess
    End Function

    'initial smoothing was one of the typical parameters, it has been removed
    Protected Function SetParametersToDefault_InitialSmoothing(ByVal typicalSmoothing As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Smoothing is sqrt(0.5 / units), where units = (0.3 / s²) · rows^(0.5 / inputs). For
        ' example, s = 0.5, 100 rows and 1 input give t = 1.2, units = 12 and a smoothing of about
        ' 0.204.
        Dim fSuccess As Boolean = True

        ' A non-positive typical smoothing, no training rows or no inputs returns False without
        ' writing anything.
        If typicalSmoothing > 0D Then
            Dim trainingRows As Integer = NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False, Nothing, connection, 0)
            Dim inputs As Integer = NumberOfInputs(connection)
            If trainingRows > 0 AndAlso inputs > 0 Then
                Dim t As Double = 0.3 / typicalSmoothing ^ 2
                Dim units As Double = t * trainingRows ^ (0.5 / inputs)
                Dim initialSmoothing As Double = Math.Sqrt(0.5 / units)

                ' The result is written to the PNN smoothing parameter. A failed write is the only
                ' other route to False.
                If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.PNNSmoothing), initialSmoothing, Nothing) Then
                    fSuccess = False
                End If
            Else
                fSuccess = False
            End If
        Else
            fSuccess = False
        End If

        Return fSuccess
    End Function

    ''' <summary>
    ''' Chooses the first hidden layer's node count so that training rows per weight come closest to
    ''' targetRatio. Each later layer gets half the previous one's nodes, rounded up. Then writes
    ''' PEs#1..PEs#N. Nothing is set when there are no layers or no training rows.
    ''' </summary>
    Protected Function SetParametersToDefault_InitialWeights(ByVal targetRatio As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim fSuccess As Boolean = True
        Dim i As Integer


        ' The layer count defaults to 1 when the parameter is absent. When the tap count is
        ' positive, the first tap value multiplies the input count, which increases the weights of
        ' the first layer.
        Dim LayersTotal As Integer = CInt(ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Count), 1, connection))
        Dim LayerAutoAssociative As Integer = CInt(ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Count), 0, connection))
        Dim UnitDivision As Integer = 1
        If LayerAutoAssociative > 0 Then
            UnitDivision = CInt(ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Prefix) & 1, 1, Nothing))
        End If

        If LayersTotal > 0 Then         'Only do this if we have at least 1 neural layer, otherwise don't both with this information.
            Dim trainingRows As Integer = NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False, Nothing, connection, 0)
            If trainingRows > 0 Then
                Dim UnitCount As Integer

                'Calculate initially the best Unit number
                Dim improvementFinished As Boolean = True
                Dim weightsMin As Integer = 1
                Dim incrementer As Integer = 1
                Dim previousIterationBestRatioDifference As Double = 1000 'Initialized with a really big number
                Dim previousIterationBestWeightCount As Integer = 0
                Dim currentIterationBestRatioDifference As Double = 0 'comparison only
                Dim currentIterationWeightTotal As Integer = 0   'if encountered inside layer loops
                Dim currentIterationBestWeightCount As Integer = 0
                Dim currentIterationSampleToWeightCount As Double
                Dim hiddenNumber As Integer = 0


                ' Tries first-layer sizes 1, 2, 3, … in turn. Each layer costs (units below ×
                ' nodes + nodes) weights, and the next layer gets half the nodes, rounded up. The
                ' search stops at the first size whose distance to targetRatio does not strictly
                ' improve. For example, with 4 inputs, 2 layers, 1 output, 200 rows and a target
                ' of 2, size 9 gives 45 + 45 + 5 + 5 = 100 weights, a ratio of exactly 2. Size 10
                ' gives 110 weights and is worse, so 9 is kept.
                While improvementFinished
                    ' The unit count is reset for every candidate, so each candidate's total
                    ' starts again from the input layer.
                    UnitCount = NumberOfInputs(connection) * UnitDivision

                    currentIterationBestWeightCount = incrementer
                    currentIterationWeightTotal = 0
                    For i = 1 To LayersTotal
                        currentIterationWeightTotal += (UnitCount * currentIterationBestWeightCount + currentIterationBestWeightCount)     'adjust weights
                        UnitCount = currentIterationBestWeightCount                           'adjust for next time
                        currentIterationBestWeightCount = CInt(Math.Ceiling(0.5 * UnitCount))
                    Next
                    ' The output layer adds last-hidden-nodes × outputs weights, with no bias
                    ' term.
                    currentIterationWeightTotal += (UnitCount * NumberOfDesired(connection))      'adjust for output nodes

                    currentIterationSampleToWeightCount = trainingRows / currentIterationWeightTotal
                    currentIterationBestRatioDifference = Math.Abs(targetRatio - currentIterationSampleToWeightCount)
                    ' The zero check accepts the first candidate unconditionally. A tie in
                    ' distance counts as no improvement and ends the search.
                    If previousIterationBestWeightCount = 0 OrElse (currentIterationBestRatioDifference < previousIterationBestRatioDifference) Then
                        previousIterationBestRatioDifference = currentIterationBestRatioDifference
                        previousIterationBestWeightCount = incrementer
                    Else
                        improvementFinished = False
                    End If

                    incrementer += 1
                End While

                ' The minimum starts from the declared minimum of the per-layer node parameter and
                ' is then raised to the output count when that is larger.
                weightsMin = CInt(clsDPProcessingDefinitionParameter.ParameterEnum_MinimumValue(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix))

                ' No hidden layer may have fewer nodes than there are outputs, nor fewer than the
                ' NumberOfPES_Prefix parameter's minimum.
                If NumberOfDesired(connection) > weightsMin Then
                    weightsMin = NumberOfDesired(connection)           'assume that the minimum value can be not smaller than the number of outputs.
                End If

                'calculate the best Unit number
                'set up the variables for calculation
                UnitCount = NumberOfInputs(connection) * UnitDivision
                ' The best size is replayed layer by layer. Each layer is clamped to the minimum
                ' before it is written, and the clamped value is then halved for the next layer.
                ' For example, a best size of 9 with a minimum of 6 over 2 layers writes 9 and
                ' then 6, since ceil(4.5) = 5 is raised to 6. Clamping happens only here, not in
                ' the search.
                hiddenNumber = previousIterationBestWeightCount
                'calculate the best variable for each layer from top to bottom
                For i = 1 To LayersTotal
                    If hiddenNumber < weightsMin Then
                        hiddenNumber = weightsMin
                    End If
                    ' The layer index is appended to the parameter name, so layer 1 writes the
                    ' parameter named by the NumberOfPES_Prefix brief name followed by 1.
                    If Not SetParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix) & i, hiddenNumber, Nothing) Then
                        fSuccess = False
                    End If
                    UnitCount = hiddenNumber                           'adjust for next time
                    hiddenNumber = CInt(Math.Ceiling(0.5 * UnitCount))
                Next
            End If
        End If

        ' Having no layers or no training rows still returns True. Only a failed write yields
        ' False.
        Return fSuccess
    End Function

#End Region


#End Region

    ''' <summary>
    ''' Rebuilds m_DisplayName from scratch. If any of the three loads fails, the name becomes "Task
    ''' #" plus the ID and the result is False.
    ''' </summary>
    Public Function UpdateDisplayName(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim fSuccess As Boolean = True

        Try
            ' AndAlso short-circuits, so later loads are skipped once an earlier one fails.
            If Storage_LoadProcessingDefinition(False, connection) AndAlso Storage_LoadColumns(connection, False) AndAlso Storage_LoadParameters(connection) Then
                m_DisplayName = ""

                If IsNeuralProcessing(Nothing) Then
                    ' The neural prefix is chosen in this order: a positive partial index gives
                    ' "Desired #n, Model", experiment 0 gives "Project Model", and anything else
                    ' gives "Model". The topology name follows after " - ".
                    If m_ModelPartialIndex > 0 Then
                        m_DisplayName = "Desired #" & m_ModelPartialIndex & ", Model"
                    ElseIf m_ExperimentID = 0 Then
                        m_DisplayName = "Project Model"
                    Else
                        m_DisplayName = "Model"
                    End If
                    m_DisplayName = m_DisplayName & " - " & TopologyName(True, connection)

                    ' The display values of evolvable parameters are appended, comma-separated in
                    ' parentheses, directly after the topology with no space, e.g. "(a,b)".
                    Dim evolvedParameterCount As Integer = 0
                    For Each taskParameter As clsDPTaskParameter In m_Parameters
                        If ParameterCanBeEvolved(taskParameter, connection, False) Then
                            If evolvedParameterCount = 0 Then
                                m_DisplayName &= "("
                            Else
                                m_DisplayName &= ","
                            End If
                            m_DisplayName &= taskParameter.DisplayValue(connection)
                            evolvedParameterCount += 1
                        End If
                    Next
                    If evolvedParameterCount > 0 Then
                        m_DisplayName &= ")"
                    End If

                    ' One input adds its column's display name. Several inputs add only their
                    ' count, and zero inputs add nothing.
                    If InputCount(connection) = 1 Then
                        m_DisplayName = m_DisplayName & " w/ " & InputColumns(connection)(0).DisplayName(connection)
                    ElseIf InputCount(connection) > 1 Then
                        m_DisplayName = m_DisplayName & " w/ " & InputCount(connection) & " inputs"
                    End If

                    ' A task with a source task cites the source model's local number, together
                    ' with the evolution description or the word "Evolving". The base-model suffix
                    ' applies only when there is no source task.
                    If m_SourceTaskID > 0 Then
                        Dim sourceModel As clsDPModel = ModelForSourceTask(connection)
                        If sourceModel IsNot Nothing Then
                            If m_EvolutionDescription <> "" Then
                                m_DisplayName = m_DisplayName & " (Model #" & sourceModel.LocalModelNumber & ", " & m_EvolutionDescription & ")"
                            Else
                                m_DisplayName = m_DisplayName & " (Evolving Model #" & sourceModel.LocalModelNumber & ")"
                            End If
                        End If
                    ElseIf m_SpecialCaseType = clsDPTask.SpecialCaseTypeEnum.ForceTryInputs Then
                        m_DisplayName &= " (Base Model)"
                    End If
                ElseIf IsPartialModelCombiner(Nothing) Then
                    ' A combiner lists the local model numbers of its input columns, e.g. "Model -
                    ' Combine 3,7".
                    For Each inputColumn As clsDPTaskColumn In m_InputColumns
                        If m_DisplayName <> "" Then
                            m_DisplayName &= ","
                        End If
                        m_DisplayName &= inputColumn.LocalModelNumber(connection).ToString()
                    Next
                    m_DisplayName = "Model - Combine " & m_DisplayName
                Else
                    Dim inputsText As String = ""
                    ' More than 5 inputs: only the count appears, before the parentheses. With 4
                    ' or 5 inputs, names longer than 5 characters are cut to their first 3
                    ' characters plus "..", e.g. "Temperature" becomes "Tem..". With up to 3
                    ' inputs, full names are used.
                    If m_InputColumns.Count > 5 Then
                        inputsText = " w/ " & m_InputColumns.Count & " inputs "
                    Else
                        For Each inputColumn As clsDPTaskColumn In m_InputColumns
                            If m_DisplayName <> "" Then
                                m_DisplayName &= ","
                            End If
                            If m_InputColumns.Count > 3 Then
                                If inputColumn.DisplayName(connection).Length > 5 Then
                                    m_DisplayName = m_DisplayName & inputColumn.DisplayName(connection).Substring(0, 3) & ".."
                                Else
                                    m_DisplayName &= inputColumn.DisplayName(connection)
                                End If
                            Else
                                m_DisplayName &= inputColumn.DisplayName(connection)
                            End If
                        Next
                    End If

                    ' Evolvable parameters are added as Name=Value: integer types with no
                    ' decimals, others with three, e.g. "Rate=0.125". They share the comma list
                    ' with any input names.
                    For Each taskParameter As clsDPTaskParameter In m_Parameters
                        If ParameterCanBeEvolved(taskParameter, connection, False) Then
                            If m_DisplayName <> "" Then
                                m_DisplayName &= ","
                            End If
                            If taskParameter.ParameterType(Nothing) = clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer Then
                                m_DisplayName = m_DisplayName & taskParameter.Name(connection) & "=" & taskParameter.Value.ToString("F0")
                            Else
                                m_DisplayName = m_DisplayName & taskParameter.Name(connection) & "=" & taskParameter.Value.ToString("F3")
                            End If
                        End If
                    Next

                    ' The final shape is the definition's brief name, the optional input count,
                    ' then the parenthesised list, e.g. "X w/ 6 inputs (Rate=0.125)".
                    m_DisplayName = m_ProcessingDefinition.BriefName & inputsText & "(" & m_DisplayName & ")"
                End If

                'make the name unique within the experiment
                Dim nameNumber As Integer = 1
                Dim baseName As String = m_DisplayName
                While modDPDatabase.Database_ExperimentHasTaskName(m_ExperimentID, m_DisplayName, False, connection)
                    nameNumber += 1
                    m_DisplayName = baseName & " #" & nameNumber
                End While
            Else
                ' This fallback is also used when a load returns False, so the name is never left
                ' empty on that path.
                m_DisplayName = "Task #" & ID
                fSuccess = False
            End If
        Catch ex As Exception
            fSuccess = False
        End Try

        ' The failure helper is called on both paths and is given the success flag and the current
        ' method.
        GenerateFailMessage(fSuccess, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Return fSuccess
    End Function

End Class
