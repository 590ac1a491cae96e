' Runs one neural-network work unit end to end through an external network library: it checks the
' task's columns, loads the task and recreates a neural model, then initializes and configures the
' network (best-weight saving, random seed, samples per exemplar, optional GPU). It reads the
' input and desired arrays, trains inside a heavy-CPU section granted by the thread controller,
' and on success stores and reloads the best weights, records training statistics, runs recall and
' internal sensitivity, and finalizes model statistics. A database connection is opened and closed
' separately for setup, data loading and saving, so none of these connections stays open across
' the training call. One `success` flag and one failure message run through every step, so each
' later step is skipped once an earlier one fails. The network object is released in the outer
' Finally whatever the outcome.
Imports NSNDModule

Partial Class clsDPWorkUnit
    Inherits clsDPCalculationObject



    ''' <summary>
    ''' Returns True when the unit completed, or when it was deferred for lack of GPU memory; in
    ''' that case deferExecution is also True and the caller is expected to run the unit again
    ''' later. A stop request or any failed step returns False, with the reason passed to
    ''' GenerateFailMessage at the end.
    ''' </summary>
    Public Function PerformWork_Neural_CSWDLL(ByVal threadController As clsDPThreadController, ByRef deferExecution As Boolean) As Boolean
        Dim success As Boolean = True
        Dim resultFailureMessage As String = ""
        ' Stays 0 unless the network is dynamic; then it holds the training row count rounded down
        ' to a whole number of exemplars and is passed to data reading and row counting.
        Dim trainCount As Integer = 0

        ' Cleared at entry because it is ByRef; only the return-code-5 branch after training sets
        ' it back to True.
        deferExecution = False


        '----------------------------------------
        'Load ID, create model
        Dim connection1 As clsDPDatabaseConnectionWrapper = Nothing
        ' Records whether this method opened the connection, so Database_CloseConnectionIfNeeded
        ' closes only a connection opened here and leaves one owned by a caller alone.
        Dim didWeOpenConnection As Boolean = False
        If Database_OpenConnectionIfNeeded(connection1, didWeOpenConnection, True, True) Then
            Try
                'Verify column entries
                If (success AndAlso VerifyColumns(True, True, True, connection1) = False) Then
                    success = False
                    resultFailureMessage = "VerifyColumns failed."
                End If

                'Load task
                If (success AndAlso Storage_LoadTask(connection1) = False) Then
                    success = False
                    resultFailureMessage = "Could not load task entry."
                End If

                'Re-create model
                If (success AndAlso m_Data.CreateModelForTask(m_Task, clsDPModel.ModelTypeEnum.NeuralModel, connection1) = False) Then
                    success = False
                    resultFailureMessage = "Could not create model entry."
                End If

            Catch ex As Exception
                success = False
                resultFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "connection1")
            Finally
                ' Runs on success, failure and exception alike, so the setup connection never
                ' stays open across the long training phase.
                Database_CloseConnectionIfNeeded(connection1, didWeOpenConnection, True)
                connection1 = Nothing
            End Try
        Else
            'TDCSnote: In this case we do NOT want to create a general sql connection error message.
            success = False
            resultFailureMessage = "Could not get connection."
            m_HaveLocalGeneralError = True
        End If


        '----------------------------------------
        'Train
        If (success) Then
            Try
                ' The library path is built from the configured folder and the processing
                ' definition's file name, and the initializer fills resultFailureMessage with its
                ' own reason if it fails.
                success = CalcNeural_Initialize(FileSystem_PathNameOfFileInFolder(CSWDLLPath(), m_ProcessingDefinition.ProcessingFileName), m_ProcessingDefinition.ProcessingFilePassword, m_ProcessingDefinition.InternalNeuralNetworkType, resultFailureMessage)
                ' These library setters return True (nonzero) on failure, which is why a True
                ' result turns `success` off here and in the other configuration calls below.
                If (success AndAlso m_CSWNetwork.SetSaveBestWeightsEnabled(True)) Then
                    success = False
                    resultFailureMessage = "Could not enable save best weights."
                End If
                ' The seed comes from the training pass number of subtask 0, so repeating the same
                ' pass reproduces the same starting weights, while different passes start from
                ' different weights.
                If (success AndAlso m_CSWNetwork.SeedRandom(CType(DataAllocation.TrainingPassForSubtaskNumber(0), UInteger))) Then
                    success = False
                    resultFailureMessage = "Could not seed random weights for pass #" & DataAllocation.TrainingPassForSubtaskNumber(0) & "."
                End If

                ' Only dynamic networks group rows into exemplars; for other networks trainCount
                ' stays 0.
                If (success AndAlso m_CSWNetwork.IsDynamicNetwork()) Then
                    'Check for sample size override from customized DLL
                    Dim newSamplesPerExemplar As Integer = m_CSWNetwork.GetSamplesPerExemplar()
                    ' The library's requested exemplar size is capped at the training row count.
                    ' For example, a request of 50 with 30 training rows becomes 30 and is sent
                    ' back through SetSamplesPerExemplar, while 0 training rows fails the unit.
                    If (newSamplesPerExemplar > NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False)) Then
                        newSamplesPerExemplar = NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False)
                        If (newSamplesPerExemplar = 0) Then
                            success = False
                            resultFailureMessage = "No training data available."
                        ElseIf (m_CSWNetwork.SetSamplesPerExemplar(newSamplesPerExemplar)) Then
                            success = False
                            resultFailureMessage = "Could not set samples per exmplar to " & newSamplesPerExemplar & "."
                        End If
                    End If

                    If (success) Then
                        ' Integer division with / yields a Double in Visual Basic, so Floor is
                        ' needed to drop the partial exemplar. For example, 1003 rows with 10
                        ' samples per exemplar gives Floor(100.3) * 10 = 1000 rows used for
                        ' training.
                        trainCount = CInt(Math.Floor(NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, False) / newSamplesPerExemplar) * newSamplesPerExemplar)
                    End If
                End If

                'Startup default GPU as well
                If (success AndAlso Engine_IsAcceleratorAvailable() AndAlso m_CSWNetwork_CanUseAccelerator AndAlso NumberOfWeights(connection1) >= 50) Then
                    'Assume single GPU on node
                    If (m_CSWNetwork.SetGPUEnabled(True)) Then
                        success = False
                        resultFailureMessage = "Could not set GPU enabled."
                    ElseIf (m_CSWNetwork.SetGPUDoublePrecision(GetComputerSetting("Accelerator Double", False))) Then
                        success = False
                        resultFailureMessage = "Could not set GPU double precision flag."
                    ElseIf (m_CSWNetwork.SetGPUDeviceMap(GetComputerSetting("Accelerator Devices Enabled", 0), _
                                                         GetComputerSetting("Accelerator Device1", -1), _
                                                         GetComputerSetting("Accelerator Device2", -1), _
                                                         GetComputerSetting("Accelerator Device3", -1), _
                                                         GetComputerSetting("Accelerator Device4", -1))) Then
                        success = False
                        resultFailureMessage = "Could not set GPU device map."
                    Else
                        ' The GPU is configured only when an accelerator is present, the loaded
                        ' network can use it and it has at least 50 weights. Each setting is
                        ' applied only if the one before it succeeded, with device slots
                        ' defaulting to -1 when not configured. The Loading state set here becomes
                        ' Active once the heavy-CPU section is entered, and Completed after
                        ' training.
                        SetSpecialProcessingType(SpecialProcessingTypeEnum.Neural_AcceleratorLoading, connection1)
                    End If
                End If

                ' Opens a second connection for data reading, since the setup connection was
                ' closed in the earlier Finally.
                If (Database_OpenConnectionIfNeeded(connection1, didWeOpenConnection, True, True)) Then
                    Try
                        ' Whether the training set includes cross-validation rows decides which
                        ' rows are read into the arrays. trainCount limits a dynamic network to
                        ' whole exemplars.
                        If (success AndAlso Not m_Data.ReadInputAndDesiredDataToArrays(ProjectID, ExperimentID(False), threadController, connection1, IsTrainingSetIncludingCrossVal(connection1), trainCount, resultFailureMessage)) Then
                            success = False
                            ' When reading was cut short by a stop request, a fixed stop message
                            ' replaces the reader's own reason, so a cancelled run is not reported
                            ' as a data error.
                            If (threadController.StopRequested) Then
                                resultFailureMessage = "Read data stopped by thread."
                            Else
                                resultFailureMessage = "Could not load data: " & resultFailureMessage
                            End If
                        End If

                        ' Progress moves to 0.1 after data loading, 0.5 after training, 0.9 after
                        ' recall and 1.0 after sensitivity.
                        If (success AndAlso Not UpdatePercentComplete(0.1, connection1)) Then
                            success = False
                            resultFailureMessage = "UpdatePercentComplete failed."
                        End If

                        ' Desired-output statistics are computed from the loaded data before
                        ' training starts.
                        If (success AndAlso Not PerformWork_Neural_SetOutputNeuralDesiredStatistics(threadController, connection1)) Then
                            success = False
                            resultFailureMessage = "SetOutputNeuralDesiredStatistics failed."
                        End If

                    Catch ex As Exception
                        success = False
                        resultFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "connection2")
                    Finally
                        Database_CloseConnectionIfNeeded(connection1, didWeOpenConnection, True)
                        connection1 = Nothing
                    End Try
                Else
                    'TDCSnote: In this case we do NOT want to create a general sql connection error message.
                    success = False
                    resultFailureMessage = "Could not get connection."
                    m_HaveLocalGeneralError = True
                End If


                'Train:
                '****************
                'TDCS WORK: WEIGHT UPDATE!
                'TDCSnote: The following section *may* be called in PARALLEL (i.e. threaded)
                If (success) Then
                    ' Set before the request, which may block, so the waiting state can be seen
                    ' while this unit queues for the section; it is cleared on both the granted
                    ' and refused paths.
                    m_WaitingForHeavyCPUSection = True
                    ' Only one holder at a time trains inside this section. ReleaseHeavyCPU in the
                    ' Finally of the following Try frees it on every path, including the GoTo
                    ' Release jumps and exceptions.
                    If (threadController.RequestStartHeavyCPU(True)) Then
                        ' Everything up to the Release label runs while holding the heavy-CPU
                        ' section. The Catch below records exceptions with the "HeavyCPU" context.
                        Try
                            m_WaitingForHeavyCPUSection = False

                            'Setup GPU call back timer for state change
                            If (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorLoading) Then
                                ' The Active state is set only once the section is granted, so a
                                ' unit still waiting in the queue stays in the Loading state.
                                SetSpecialProcessingType(SpecialProcessingTypeEnum.Neural_AcceleratorActive, connection1)
                            End If

                            Dim numberOfEpochsTrained As Integer = 0
                            Dim epochOfBestCost As Integer = 0
                            Dim secondsTrained As Integer = 0
                            Dim trainResults As Integer

                            If (success) Then
                                'Track time
                                Dim trainStartTimeUtc As Date = Date.UtcNow

                                'Allow neural data to be tracked?
                                threadController.SetStatusText("Train " & ReportString, "", clsDPThreadController.StateEnum.Running)

                                'Callback to track time and for status
                                Dim numberOfEpochs_Cap As Integer = CInt(CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochs), clsDPProcessingDefinitionParameter.ParameterEnum_InitialValue(clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochs)))
                                ' Both caps are read from the processing definition's parameters,
                                ' falling back to each parameter's initial value when no value is
                                ' set.
                                Dim numberOfEpochsWithoutImprovement_Cap As Integer = CInt(CalcData_ParameterValue(clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochsWithoutImprovement), clsDPProcessingDefinitionParameter.ParameterEnum_InitialValue(clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochsWithoutImprovement)))

                                'Enforce PNN Stop Limits
                                If (m_ProcessingDefinition.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN) Then
                                    ' PNN networks ignore the configured limits and always train
                                    ' for at most 3 epochs, with the without-improvement cap set
                                    ' to 0.
                                    numberOfEpochs_Cap = 3
                                    numberOfEpochsWithoutImprovement_Cap = 0
                                End If

                                'Reset train results to 'unassigned'
                                trainResults = -1

                                ' The epoch-ended delegate reads the thread controller, the two
                                ' caps and the last cost from these fields while Train_Double
                                ' runs, so they have to be set before training and are cleared
                                ' right after it.
                                m_CSWNetwork.SetOnEpochEndedFunctionPointer(m_OnEpochEndedDelegate)
                                m_Callback_ThreadController = threadController
                                m_Callback_MaxEpochs = numberOfEpochs_Cap
                                m_Callback_MaxEpochsWithoutImprovement = numberOfEpochsWithoutImprovement_Cap
                                ' Double.MaxValue is the largest Double, so any finite cost
                                ' reported by the first epoch is below it.
                                m_Callback_LastCost = Double.MaxValue 'Unassigned


                                ' A cross-validation range is only used for choosing the best
                                ' weights when it exists and is not already folded into the
                                ' training set. In that case the best weights come from the
                                ' cross-validation cost rather than the training cost, and the
                                ' cross-validation rows and arrays are passed to Train_Double.
                                If (m_Data.HasTrainingRange(clsDPDataAllocation.DataAllocationSetEnum.CrossVal) AndAlso Not IsTrainingSetIncludingCrossVal(connection1)) Then
                                    m_CSWNetwork.SetSaveBestWeightsForTraining(False)
                                    m_CSWNetwork.SetCrossValidationEnabled(True)

                                    ' Only the double-precision training entry is called. If
                                    ' UseDoubles returns False, trainResults stays -1 and the unit
                                    ' fails below with "return code: -1".
                                    If (m_CSWNetwork.UseDoubles()) Then
                                        ' In ND mode with an active accelerator, GPU memory
                                        ' figures and the data sizes are logged before training
                                        ' and the return code after it, at debug severity only.
                                        If (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive AndAlso Engine_InNDMode()) Then
                                            Dim debugInfo_ND_ReservedCount As Integer = 0
                                            Dim debugInfo_ND_TotalCount As Integer = 0
                                            Dim debugInfo_ND_UseDouble As Boolean
                                            Dim debugInfo_ND_WasGPUAvailable As Boolean
                                            Dim debugInfo_ND_IsMemoryAvailable As Boolean

                                            debugInfo_ND_UseDouble = GetComputerSetting("Accelerator Double", False)
                                            debugInfo_ND_WasGPUAvailable = m_CSWNetwork.GetGPUMemInfo(debugInfo_ND_ReservedCount, debugInfo_ND_TotalCount)
                                            debugInfo_ND_IsMemoryAvailable = m_CSWNetwork.GetGPUMemoryAvailable(NumberOfWeights(connection1), NumberOfOutputs(connection1), CInt(IIf(debugInfo_ND_UseDouble, 1, 0)))
                                            GenerateMessage("ND: GPU: " & FileSystem_ExtractFileNameFromFilePath(m_ProcessingDefinition.ProcessingFileName) & ", RC=" & IIf(debugInfo_ND_WasGPUAvailable, "T", "F") & ", FM=" & debugInfo_ND_ReservedCount & ", TM=" & debugInfo_ND_TotalCount & ", MA=" & IIf(debugInfo_ND_IsMemoryAvailable, "T", "F") & ", DP=" & IIf(debugInfo_ND_UseDouble, "T", "F") & ", WT=" & NumberOfWeights(connection1) & ", EP=" & numberOfEpochs_Cap & ", TR=" & NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, threadController, connection1, trainCount) & ", TI=" & m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Input).Count & ", TD=" & m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Desired).Count & ", CVR=" & NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, True, threadController, connection1, trainCount) & ", CVI=" & m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, clsDPProcessingData.DataUsageTypeEnum.Input).Count & ", CVD=" & m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, clsDPProcessingData.DataUsageTypeEnum.Desired).Count, clsDPMessage.MessageSeverity.Severity_Debug_Info)
                                        End If

                                        ' The training row count is passed with trainCount, but
                                        ' the cross-validation row count is passed with 0, so only
                                        ' the training rows are trimmed to whole exemplars.
                                        trainResults = m_CSWNetwork.Train_Double(numberOfEpochs_Cap, _
                                                        NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, threadController, connection1, trainCount), _
                                                        m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Input), _
                                                        m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Desired), _
                                                        NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, True, threadController, connection1, 0), _
                                                        m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, clsDPProcessingData.DataUsageTypeEnum.Input), _
                                                        m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.CrossVal, clsDPProcessingData.DataUsageTypeEnum.Desired))

                                        ' The after-training log repeats the GPU memory query, so
                                        ' the memory use before and after Train_Double can be
                                        ' compared in the debug messages.
                                        If (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive AndAlso Engine_InNDMode()) Then
                                            Dim debugInfo_ND_ReservedCount2 As Integer = 0
                                            Dim debugInfo_ND_TotalCount2 As Integer = 0
                                            Dim debugInfo_ND_WasGPUAvailable2 As Boolean = m_CSWNetwork.GetGPUMemInfo(debugInfo_ND_ReservedCount2, debugInfo_ND_TotalCount2)
                                            GenerateMessage("ND: GPU: " & FileSystem_ExtractFileNameFromFilePath(m_ProcessingDefinition.ProcessingFileName) & ", RC=" & IIf(debugInfo_ND_WasGPUAvailable2, "T", "F") & ", FM=" & debugInfo_ND_ReservedCount2 & ", TM=" & debugInfo_ND_TotalCount2 & ", RC=" & trainResults, clsDPMessage.MessageSeverity.Severity_Debug_Info)
                                        End If
                                    End If
                                Else
                                    ' Without a separate cross-validation set, the best weights
                                    ' are chosen by the training cost and cross-validation is
                                    ' switched off explicitly, since the library object is
                                    ' configured field by field.
                                    m_CSWNetwork.SetSaveBestWeightsForTraining(True)
                                    m_CSWNetwork.SetCrossValidationEnabled(False)

                                    If (m_CSWNetwork.UseDoubles()) Then
                                        If (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive AndAlso Engine_InNDMode()) Then
                                            Dim debugInfo_ND_ReservedCount As Integer = 0
                                            Dim debugInfo_ND_TotalCount As Integer = 0
                                            Dim debugInfo_ND_UseDouble As Boolean
                                            Dim debugInfo_ND_WasGPUAvailable As Boolean
                                            Dim debugInfo_ND_IsMemoryAvailable As Boolean

                                            debugInfo_ND_UseDouble = GetComputerSetting("Accelerator Double", False)
                                            debugInfo_ND_WasGPUAvailable = m_CSWNetwork.GetGPUMemInfo(debugInfo_ND_ReservedCount, debugInfo_ND_TotalCount)
                                            debugInfo_ND_IsMemoryAvailable = m_CSWNetwork.GetGPUMemoryAvailable(NumberOfWeights(connection1), NumberOfOutputs(connection1), CInt(IIf(debugInfo_ND_UseDouble, 1, 0)))
                                            GenerateMessage("ND: GPU: " & FileSystem_ExtractFileNameFromFilePath(m_ProcessingDefinition.ProcessingFileName) & ", RC=" & IIf(debugInfo_ND_WasGPUAvailable, "T", "F") & ", FM=" & debugInfo_ND_ReservedCount & ", TM=" & debugInfo_ND_TotalCount & ", DP=" & IIf(debugInfo_ND_UseDouble, "T", "F") & ", MA=" & IIf(debugInfo_ND_IsMemoryAvailable, "T", "F") & ", WT=" & NumberOfWeights(connection1) & ", EP=" & numberOfEpochs_Cap & ", TR=" & NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, threadController, connection1, trainCount) & ", TI=" & m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Input).Count & ", TD=" & m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Desired).Count, clsDPMessage.MessageSeverity.Severity_Debug_Info)
                                        End If

                                        ' Same call as the cross-validation branch, but with only
                                        ' the training rows and arrays.
                                        trainResults = m_CSWNetwork.Train_Double(numberOfEpochs_Cap, NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, threadController, connection1, trainCount), m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Input), m_Data.FlatDataArrayForDataSetAndUsage(clsDPDataAllocation.DataAllocationSetEnum.Training, clsDPProcessingData.DataUsageTypeEnum.Desired))

                                        If (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive AndAlso Engine_InNDMode()) Then
                                            Dim debugInfo_ND_ReservedCount2 As Integer = 0
                                            Dim debugInfo_ND_TotalCount2 As Integer = 0
                                            Dim debugInfo_ND_WasGPUAvailable2 As Boolean = m_CSWNetwork.GetGPUMemInfo(debugInfo_ND_ReservedCount2, debugInfo_ND_TotalCount2)
                                            GenerateMessage("ND: GPU: " & FileSystem_ExtractFileNameFromFilePath(m_ProcessingDefinition.ProcessingFileName) & ", RC=" & IIf(debugInfo_ND_WasGPUAvailable2, "T", "F") & ", FM=" & debugInfo_ND_ReservedCount2 & ", TM=" & debugInfo_ND_TotalCount2 & ", RC=" & trainResults, clsDPMessage.MessageSeverity.Severity_Debug_Info)
                                        End If
                                    End If
                                End If

                                ' Cleared right after training so the callback fields do not keep
                                ' this run's thread controller or caps into the next use of the
                                ' object.
                                m_Callback_ThreadController = Nothing
                                m_Callback_MaxEpochs = 0
                                m_Callback_MaxEpochsWithoutImprovement = 0
                                ' Assigning Nothing to a Double stores 0, not the Double.MaxValue
                                ' used as the starting value.
                                m_Callback_LastCost = Nothing

                                ' Return code 0 means training finished, so the epoch counts and
                                ' elapsed time are collected for SetTrainingStatistics. Code 5 is
                                ' handled as a GPU memory shortage, and any other code fails the
                                ' unit.
                                If (trainResults = 0) Then
                                    numberOfEpochsTrained = m_CSWNetwork.GetNumberOfEpochsTrained()
                                    epochOfBestCost = m_CSWNetwork.GetEpochOfBestCost()
                                    ' CInt rounds the elapsed seconds to the nearest integer. A
                                    ' run of 0.4 seconds therefore rounds to 0, and the check
                                    ' below stores it as 1.
                                    secondsTrained = CInt(Date.UtcNow.Subtract(trainStartTimeUtc).TotalSeconds)
                                    If (secondsTrained < 1) Then
                                        'Flag Unassigned
                                        secondsTrained = 1
                                    End If
                                ElseIf (trainResults = 5) Then
                                    'Wait for GPU to free up memory
                                    If (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive) Then
                                        ' Deferral leaves `success` True, and the later
                                        ' deferExecution check skips saving, so the caller gets
                                        ' True with deferExecution set and can requeue the unit.
                                        deferExecution = True
                                        GenerateMessage("Deferring processing due to lack of GPU memory.", clsDPMessage.MessageSeverity.Severity_Info)
                                    Else
                                        ' Code 5 without an active accelerator cannot be retried
                                        ' by deferring, so it is logged as an error and the unit
                                        ' fails.
                                        GenerateMessage("Received RC=5 when accelerator not requested.", clsDPMessage.MessageSeverity.Severity_Error)

                                        success = False
                                    End If
                                Else
                                    ' The failure text records whether a cross-validation range
                                    ' existed and the raw return code. For example, code 3 with
                                    ' cross-validation gives "Training (with CV) failed with
                                    ' return code: 3".
                                    success = False

                                    'Build error message based on whether we have a crossval range or not...
                                    If (m_Data.HasTrainingRange(clsDPDataAllocation.DataAllocationSetEnum.CrossVal)) Then
                                        resultFailureMessage = "Training (with CV)"
                                    Else
                                        resultFailureMessage = "Training (no CV)"
                                    End If
                                    resultFailureMessage = resultFailureMessage & " failed with return code: " & trainResults
                                End If
                            End If

                            'Reset GPU conditions
                            If (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive) Then
                                ' Every path that reached the Active state moves to Completed
                                ' here, including deferred and failed training, before any saving
                                ' is done.
                                SetSpecialProcessingType(SpecialProcessingTypeEnum.Neural_AcceleratorCompleted, connection1)
                            End If

                            'Check for canceled request before saving
                            If (threadController.StopRequested) Then
                                ' A stop request is checked before any result is written, so a
                                ' cancelled run leaves no weights or statistics behind. The jump
                                ' to Release skips the whole save phase.
                                success = False
                                resultFailureMessage = "Stop requested."

                                'Return for clean up
                                GoTo Release

                            ElseIf (deferExecution = True) Then
                                'Continue to clean-up and return true with deferexecution flagged

                                'Return for clean up
                                resultFailureMessage = "Defer execution."
                                ' A deferred run also skips saving. Its message is only passed on
                                ' to GenerateFailMessage, which receives a non-failure flag in
                                ' this case.
                                GoTo Release

                            ElseIf (Database_OpenConnectionIfNeeded(connection1, didWeOpenConnection, True, True)) Then
                                ' Records the step in progress so that an exception caught below
                                ' names the step in its message text.
                                Dim currentSection As String = "init"

                                Try
                                    '--------------------------------
                                    'Set % complete
                                    If (success) Then
                                        currentSection = "UPC Train End"
                                        ' Each save step runs only if every earlier one succeeded,
                                        ' so the first failure stops all later writes.
                                        If (Not UpdatePercentComplete(0.5, connection1)) Then
                                            success = False
                                            resultFailureMessage = "UpdatePercentComplete failed."
                                        End If
                                    End If

                                    '--------------------------------
                                    '1: call CSWDLL to get weights
                                    If (success) Then
                                        currentSection = "GetBestWeightsString"
                                        ' An empty weight string is treated as failure. Otherwise
                                        ' the weights are stored first and then loaded back into
                                        ' the network, so that recall and sensitivity below run
                                        ' with the best weights rather than the weights from the
                                        ' last epoch.
                                        Dim weightString As String = m_CSWNetwork.GetBestWeightsString()
                                        If (weightString <> "") Then
                                            '1b: Save to local variable
                                            currentSection = "SetWeightString"
                                            If (m_Data.SetWeightString(weightString, connection1) = False) Then
                                                success = False
                                                resultFailureMessage = "Could not store best weights."
                                            Else
                                                currentSection = "LoadWeightsFromString"
                                                ' LoadWeightsFromString returns 0 on success, unlike
                                                ' the setters above, which return True on failure.
                                                Dim loadWeightResult As Integer = m_CSWNetwork.LoadWeightsFromString(weightString)
                                                If (loadWeightResult <> 0) Then
                                                    success = False
                                                    resultFailureMessage = "Could not restore best weights."
                                                End If
                                            End If
                                        Else
                                            success = False
                                            resultFailureMessage = "Could not retrieve best weights."
                                        End If
                                    End If

                                    '--------------------------------
                                    'Save general information
                                    If (success) Then
                                        currentSection = "SetTrainingStatistics"
                                        ' The epoch counts and seconds collected after a return
                                        ' code of 0 are stored here. They are only nonzero when
                                        ' training finished.
                                        If (m_Data.SetTrainingStatistics(numberOfEpochsTrained, epochOfBestCost, secondsTrained, connection1) = False) Then
                                            success = False
                                            resultFailureMessage = "SetTrainingStatistics failed."
                                        End If
                                    End If

                                    '--------------------------------
                                    'Recall data and recall statistics
                                    If (success) Then
                                        threadController.SetStatusText("Test " & ReportString, "", clsDPThreadController.StateEnum.Running)

                                        currentSection = "RecallAndStatistics"
                                        ' Recall runs the trained network over the data and
                                        ' computes the result statistics, and it uses this same
                                        ' connection.
                                        If (PerformWork_Neural_CSWDLL_RecallAndStatistics(threadController, connection1) = False) Then
                                            success = False
                                            resultFailureMessage = "Recall failed."
                                        End If
                                    End If

                                    '--------------------------------
                                    'Set % complete
                                    If (success) Then
                                        currentSection = "UPC Recall End"
                                        If (Not UpdatePercentComplete(0.9, connection1)) Then
                                            success = False
                                            resultFailureMessage = "UpdatePercentComplete failed."
                                        End If
                                    End If


                                    '--------------------------------
                                    'Calc sensitivity
                                    If (success) Then
                                        threadController.SetStatusText("Evaluate " & ReportString, "", clsDPThreadController.StateEnum.Running)

                                        currentSection = "Internal Sensitivity"
                                        ' Sensitivity is computed after recall, on the network
                                        ' that already holds the best weights.
                                        If (PerformWork_Neural_InternalSensitivity(threadController, connection1) = False) Then
                                            success = False
                                            resultFailureMessage = "Internal sensitivity failed."
                                        End If
                                    End If

                                    '--------------------------------
                                    'Set % complete
                                    If (success) Then
                                        currentSection = "UPC Stats End"
                                        If (Not UpdatePercentComplete(1.0, connection1)) Then
                                            success = False
                                            resultFailureMessage = "UpdatePercentComplete failed."
                                        End If
                                    End If

                                    '--------------------------------
                                    'Check for canceled request before saving
                                    If (threadController.StopRequested) Then
                                        ' A second stop check, made just before finalizing, so a
                                        ' stop requested during recall or sensitivity also leaves
                                        ' the model unfinalized. Jumping out of the Try still runs
                                        ' its Finally, which closes the connection.
                                        success = False
                                        resultFailureMessage = "Stop requested."

                                        'Return
                                        GoTo Release
                                    End If

                                    '--------------------------------
                                    'Unlock data allocation
                                    If (success) Then
                                        currentSection = "Finalize Stats"
                                        ' Finalizing the model statistics is the last write and
                                        ' happens only when every step before it succeeded.
                                        If (m_Data.FinalizeModelStatistics(connection1) = False) Then
                                            success = False
                                            resultFailureMessage = "FinalizeModelStatistics failed."
                                        End If
                                    End If

                                Catch ex As Exception
                                    success = False
                                    ' The exception text names the step stored in currentSection,
                                    ' for example "connection3:RecallAndStatistics".
                                    resultFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "connection3:" & currentSection)
                                Finally
                                    Database_CloseConnectionIfNeeded(connection1, didWeOpenConnection, True)
                                    connection1 = Nothing
                                End Try
                            Else
                                'TDCSnote: In this case we do NOT want to create a general sql connection error message.
                                success = False
                                resultFailureMessage = "Could not get connection."
                                m_HaveLocalGeneralError = True
                            End If

' Reached by the GoTo jumps and by normal flow alike. Releasing the heavy-CPU section is left to
' the Finally below.
Release:
                            'Nothing to do, released by TDCS

                        Catch ex As Exception
                            success = False
                            resultFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "HeavyCPU")
                        Finally
                            'Release next thread
                            threadController.ReleaseHeavyCPU()
                        End Try
                    Else
                        ' When the section is refused, the waiting flag is cleared and, unlike the
                        ' connection failures, the general error flag marks this case for general
                        ' error reporting.
                        m_WaitingForHeavyCPUSection = False
                        m_HaveLocalGeneralError = True

                        'TDCSNote: Here, we do want general error reporting.
                        success = False
                        resultFailureMessage = "Could not lock heavy CPU section."
                    End If
                End If
                'End of TDCS WORK
                '****************

            Catch ex As Exception
                success = False
                resultFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "haveDLL")
            Finally
                ' The network object is released on every path through the training phase and the
                ' reference cleared. An exception while releasing turns the result into a failure.
                If (m_CSWNetwork IsNot Nothing) Then
                    Try
                        m_CSWNetwork.ReleaseResources()
                        m_CSWNetwork = Nothing
                    Catch ex As Exception
                        success = False
                        resultFailureMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "releaseDLL")
                    End Try
                End If
            End Try
        End If

        ' The flag passed is True for success, for deferral and for a stop request, so those three
        ' outcomes are handed over the same way, with the last failure message set.
        Me.GenerateFailMessage((success OrElse deferExecution OrElse threadController.StopRequested), System.Reflection.MethodBase.GetCurrentMethod, resultFailureMessage)

        ' Deferral returns True, because only the failing branches change `success`.
        Return success
    End Function

End Class
