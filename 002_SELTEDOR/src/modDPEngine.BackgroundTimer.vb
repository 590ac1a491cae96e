' Seeds the database with processing definitions for the internal neural-network DLLs, and runs
' the server's background-timer thread. For each network ID, a list of parameters is built by
' repeated calls to the AddParameter helper. That list is compared with the stored definition,
' which is then updated or added. The WithCheck wrapper lets a sequence of these initializations
' stop after the first failure. At run time, DoServerProcessing_VerifyBackgroundTimer makes sure a
' thread is running Thread_BackgroundTimer, which opens a connection each cycle and walks the
' engine's state machine until a stop, shutdown or pending startup ends the loop.
Imports System.Threading
Imports System.Reflection

Partial Module modDPEngine

#Region "Member Variables"

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Builds the expected parameter set for one network ID and reconciles it with the database
    ''' copy. Each failed AddParameter call sets success to False, but building continues, so the
    ''' comparison and storage steps still run with the flag already cleared. layers controls the
    ''' per-layer element-count and momentum parameters. layersWithTaps controls the per-layer tap
    ''' parameters. The network ID selects the epoch, smoothing, step-size or learning-rule group.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessingDefinition_CSWDLL(ByVal internalID As clsDPProcessingDefinition.InternalNeuralNetworkEnum, ByVal treeNode As clsDPProcessingTreeNode.SystemTreeNodeEnum, ByVal layers As Int32, ByVal layersWithTaps As Int32, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        '------------------------------------------------------------------------------------------
        'Initializes processing definitions in the database for cswdll
        '------------------------------------------------------------------------------------------

        Dim success As Boolean = True
        Dim newParameterList As New List(Of clsDPProcessingDefinitionParameter)

        ' The total counts are stored as internal static values, using the caller's numbers as
        ' overrides of the enum's initial values.
        If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Count, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InternalStaticValue, layers) Then success = False
        If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Count, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InternalStaticValue, layersWithTaps) Then success = False
        If layers > 0 Then
            If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.SamplesToWeightsRatio, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InitializationValue) Then success = False
            ' One parameter is added per layer, and AddParameter appends the index to the names.
            ' For example, layers = 2 gives two entries whose names end in 1 and 2. With layers =
            ' 0, neither this block nor the samples-to-weights ratio is added.
            For layerIndex As Int32 = 1 To layers
                If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfPES_Prefix, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized, , layerIndex) Then success = False
            Next layerIndex
        End If
        If layersWithTaps > 0 Then
            ' Tap parameters are numbered independently of layers. For example, layersWithTaps = 1
            ' adds a single tap entry with suffix 1, even when layers is larger.
            For layerIndex As Int32 = 1 To layersWithTaps
                If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.NumberOfTaps_Prefix, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue, , layerIndex) Then success = False
            Next layerIndex
        End If

        ' The epoch limits default to the enum's initial values, and users may change them
        ' (ModifiableStaticValue) unless the PNN branch below overrides them.
        Dim maxEpochs As Int32 = CType(clsDPProcessingDefinitionParameter.ParameterEnum_InitialValue(clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochs), Int32)
        Dim maxEpochsWOI As Int32 = CType(clsDPProcessingDefinitionParameter.ParameterEnum_InitialValue(clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochsWithoutImprovement), Int32)
        Dim optimizationType As clsDPProcessingDefinitionParameter.OptimizationTypeEnum = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.ModifiableStaticValue
        ' For PNN the epoch limits are fixed at 3 and 0 and become internal static values, so they
        ' are not user-editable for that network.
        If internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN Then
            maxEpochs = 3
            maxEpochsWOI = 0
            optimizationType = clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InternalStaticValue
        End If
        If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochs, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, optimizationType, maxEpochs) Then success = False
        If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.MaximumEpochsWithoutImprovement, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Integer, optimizationType, maxEpochsWOI) Then success = False
        ' Exactly one of three parameter groups is added: smoothing for PNN, step size for SVM, or
        ' learning rule, output function and momentum for every other ID.
        If internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN Then
            If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.PNNTypicalSmoothing, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Double, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InitializationValue) Then success = False
            If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.PNNSmoothing, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Double, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized) Then success = False
        ElseIf internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.SVM Then
            If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.SVMStepSize, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Double, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue) Then success = False
        Else
            If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.LearningRule, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue, , , clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.CSW_LearningRule) Then success = False
            If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.OutputFunction, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue, , , clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.CSW_OutputAxon) Then success = False
            ' The loop runs layers + 1 times, so there is one more momentum entry than there are
            ' layers. For example, layers = 2 adds momentum entries 1, 2 and 3. layers = 0 still
            ' adds entry 1.
            For layerIndex As Int32 = 1 To layers + 1
                If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.MomentumStepSize_Prefix, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_Double, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.OptimizableValue_AutoInitialized, , layerIndex) Then success = False
            Next layerIndex
        End If

        Dim defaultPriority As clsDPProcessingDefinitionParameter.ProcessingPriorityEnum = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Regular
        ' The tree-node check takes precedence. An FTDNN_1 placed under one of the three listed
        ' nodes gets Low, not High. Any other combination keeps Regular.
        Select Case treeNode
            Case clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_NonTemporal_Extended, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Extended, clsDPProcessingTreeNode.SystemTreeNodeEnum.NeuralNetworks_Temporal_Regression
                defaultPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Low
            Case Else
                If internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.FTDNN_1 Then
                    defaultPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.High
                End If
        End Select
        ' The chosen priority enum is passed as the override value, so it becomes the parameter's
        ' default. It is tied to the DefaultPriority enumerator list.
        If Not InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(newParameterList, clsDPProcessingDefinitionParameter.ParameterEnum.Priority, clsDPProcessingDefinitionParameter.ParameterTypeEnum.Numeric_EnumValue, clsDPProcessingDefinitionParameter.OptimizationTypeEnum.InitializationValue, CType(defaultPriority, Int32), , clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.DefaultPriority) Then success = False

        ' The DLL name is derived from the network ID's file name plus the extension. The
        ' definition stores only the name, not a path.
        Dim dllFileName As String = clsDPProcessingDefinition.InternalNeuralNetworkEnum_FileName(internalID) & ".dll"
        Dim generateTaps As Boolean = (layersWithTaps > 0)
        ' Tap generation is switched on by any tapped layer, and is forced on for the four
        ' recurrent IDs even when layersWithTaps is 0.
        If internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.FRNN_1 OrElse internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.FRNN_2 OrElse internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PRNN_1 OrElse internalID = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PRNN_2 Then
            generateTaps = True
        End If
        ' The seed definition is the in-memory expected state. It is written to storage only in
        ' the add branch below, or used as the copy source in the update branch.
        Dim seedProcessingDefinn As clsDPProcessingDefinition = New clsDPProcessingDefinition(clsDPProcessingDefinition.InternalNeuralNetworkEnum_BriefName(internalID), clsDPProcessingDefinition.InternalNeuralNetworkEnum_FullName(internalID), internalID, CType(treeNode, Int32), dllFileName, "<dll-password>", generateTaps, newParameterList)
        ' Looks up any existing stored definition of the internal CSW DLL type for this ID, on the
        ' caller's connection if one was given.
        Dim storedProcessingDefinn As clsDPProcessingDefinition = Database_ProcessingDefinitionForInternalID(clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL, CType(internalID, Int32), connection)

        ' If a stored record exists, it is updated only when it differs from the seed. The copy
        ' runs only if success is still True after the comparison, which also receives success.
        ' Otherwise the seed is added as a new record. In both write paths, success is replaced by
        ' the write result, so an earlier AddParameter failure can be masked by a successful
        ' write.
        If storedProcessingDefinn IsNot Nothing Then
            'Processing Definition already exists.  Check to see if we need to update it...
            If Not seedProcessingDefinn.IsEquivalentTo(storedProcessingDefinn, success) Then
                '   Processing Definitions are different.  Update the stored value
                If success Then
                    success = storedProcessingDefinn.Copy(seedProcessingDefinn, clsDPObject.CopyReasonEnum.CreateDatabaseEntryFromSeed, connection)
                End If
            End If
        Else
            success = seedProcessingDefinn.Storage_Add(connection)
        End If

        Return success

    End Function


    ''' <summary>
    ''' Creates one parameter from the enum's names and limits and appends it to the caller's list.
    ''' It returns False instead of throwing when any lookup or construction fails, and in that case
    ''' nothing is added.
    ''' </summary>
    Private Function InitializeServer_VerifyProcessingDefinition_CSWDLL_AddParameter(ByRef parameterList As List(Of clsDPProcessingDefinitionParameter), ByVal parameterEnum As clsDPProcessingDefinitionParameter.ParameterEnum, ByVal parameterType As clsDPProcessingDefinitionParameter.ParameterTypeEnum, ByVal optimizationType As clsDPProcessingDefinitionParameter.OptimizationTypeEnum, Optional ByVal overrideValue As Double = Double.MaxValue, Optional ByVal index As Int32 = 0, Optional ByVal enumID As clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum = clsDPProcessingDefinitionParameterEnumValue.EnumeratorEnum.None) As Boolean
        '------------------------------------------------------------------------------------------
        'Adds a processing definition parameter to the list
        '------------------------------------------------------------------------------------------

        Dim success As Boolean = True

        Try
            Dim briefName As String = clsDPProcessingDefinitionParameter.ParameterEnum_BriefName(parameterEnum)
            Dim fullName As String = clsDPProcessingDefinitionParameter.ParameterEnum_FullName(parameterEnum)
            ' An index of 0 (the default) leaves the names unchanged. A positive index is appended
            ' as text, for example "…3" for index 3, which keeps per-layer parameters distinct.
            If index > 0 Then
                briefName &= CStr(index)
                fullName &= CStr(index)
            End If
            ' The minimum and maximum always come from the enum. Only the default value can be
            ' overridden.
            Dim defaultValue As Double = clsDPProcessingDefinitionParameter.ParameterEnum_InitialValue(parameterEnum)
            Dim minimumValue As Double = clsDPProcessingDefinitionParameter.ParameterEnum_MinimumValue(parameterEnum)
            Dim maximumValue As Double = clsDPProcessingDefinitionParameter.ParameterEnum_MaximumValue(parameterEnum)
            ' Double.MaxValue is the "no override" marker, so an override equal to exactly
            ' Double.MaxValue cannot be requested and falls back to the enum's initial value.
            If overrideValue <> Double.MaxValue Then defaultValue = overrideValue
            ' Both value types are fixed at Normal, and the fourth numeric argument is always 0
            ' for every parameter created here.
            Dim newParameter = New clsDPProcessingDefinitionParameter(briefName, fullName, parameterType, optimizationType, defaultValue, minimumValue, maximumValue, 0, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, clsDPProcessingDefinitionParameter.ValueTypeEnum.Normal, enumID)

            parameterList.Add(newParameter)

        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function


    ''' <summary>
    ''' Chains initializations. Once success is False, later calls do nothing, so a series of calls
    ''' sharing one flag stops at the first failing definition.
    ''' </summary>
    Private Sub InitializeServer_VerifyProcessingDefinition_CSWDLLWithCheck(ByRef success As Boolean, ByVal internalID As clsDPProcessingDefinition.InternalNeuralNetworkEnum, ByVal treeNode As clsDPProcessingTreeNode.SystemTreeNodeEnum, ByVal layers As Int32, ByVal layersWithTaps As Int32, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        '------------------------------------------------------------------------------------------
        'Initializes processing definitions in the database for cswdll
        '------------------------------------------------------------------------------------------

        If success Then success = InitializeServer_VerifyProcessingDefinition_CSWDLL(internalID, treeNode, layers, layersWithTaps, connection)

    End Sub

#End Region

#Region "Server Processing State Machine - Background Timer"

    ''' <summary>
    ''' Called from the server state machine. It starts the background thread when no controller
    ''' exists yet or the existing one is no longer in use, and otherwise it reports success without
    ''' doing anything.
    ''' </summary>
    Private Function DoServerProcessing_VerifyBackgroundTimer() As Boolean

        Dim success As Boolean = True

        If l_ThreadController_BackgroundTimer Is Nothing OrElse Not l_ThreadController_BackgroundTimer.IsInUse Then
            success = StartAsynchProcessing_BackgroundTimer()
        End If

        ' The fail message helper is always called; it receives the success flag and the current
        ' method.
        General_GenerateFailMessage(success, MethodInfo.GetCurrentMethod)

        Return success

    End Function


    ''' <summary>
    ''' Reuses the existing controller when possible, so the same controller object survives
    ''' restarts. Only a missing controller causes a new one to be created.
    ''' </summary>
    Private Function StartAsynchProcessing_BackgroundTimer() As Boolean

        Dim success As Boolean = True

        Try

            If l_ThreadController_BackgroundTimer Is Nothing Then
                l_ThreadController_BackgroundTimer = clsDPThreadController.GetNewThreadController(clsDPThreadController.ThreadTypeEnum.BackgroundTimer)
            Else
                ' If Reuse returns False, no thread is started and the failure is reported below.
                success = l_ThreadController_BackgroundTimer.Reuse()
            End If

            If success Then
                Dim newThread As Thread
                ' The controller is passed as the thread start argument, and the thread takes its
                ' name from the controller. Thread_BackgroundTimer therefore reports status
                ' through that same object.
                newThread = New Thread(AddressOf Thread_BackgroundTimer)
                newThread.Name = l_ThreadController_BackgroundTimer.Name
                newThread.Start(l_ThreadController_BackgroundTimer)
            End If

        Catch ex As Exception
            success = False
        End Try

        General_GenerateFailMessage(success, MethodInfo.GetCurrentMethod)

        Return success

    End Function


    ''' <summary>
    ''' Runs one cycle per pass: open a connection, update the status, handle hibernation and
    ''' requested states, do housekeeping and, when the engine is connected, run the work checks.
    ''' Each cycle then closes the connection and sleeps. The loop ends once success becomes False,
    ''' and a later pass cannot set it back to True.
    ''' </summary>
    Private Sub Thread_BackgroundTimer(ByVal threadController As clsDPThreadController)
        '-------------------------------------------------------------------------------------------------
        'This thread is the processing start point.  It calls other threads and processing functions.
        '-------------------------------------------------------------------------------------------------

        Dim success As Boolean = True
        Dim failMessage As String = ""

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing
        Dim connectionOpened As Boolean = False

        ' If entry handling fails, the loop condition is False from the start, but the Finally
        ' block still calls HandleThreadExit.
        If Not threadController.HandleThreadEntry() Then success = False : failMessage = "HandleThreadEntry failed."

        Try

            threadController.SetStatusText("Managing All Processes")

            ' The loop also stops when the local state moves to ShutdownRequested or
            ' PendingStartup, even if no stop was requested through the controller.
            While success AndAlso Not threadController.StopRequested AndAlso l_Status_LocalState <> clsDPComputer.ComputerStateEnum.ShutdownRequested AndAlso l_Status_LocalState <> clsDPComputer.ComputerStateEnum.PendingStartup

                ' A fresh connection variable is used on every pass. connectionOpened records
                ' whether this pass opened it, so that the Finally block below closes only what
                ' this pass opened.
                connection = Nothing
                connectionOpened = False
                If Database_OpenConnectionIfNeeded(connection, connectionOpened) Then
                    Try

                        '----------------------------------------
                        'Start Monitoring Computer Cycle
                        '----------------------------------------
                        If Not MonitorComputerPerformance() Then success = False : failMessage = "MonitorComputerPerformance failed."

                        '----------------------------------------
                        'Update the computer status
                        '----------------------------------------
                        '   Note that the computer status is updated for all state machine functions below this point
                        threadController.SetStatusText("Updating Last Status")
                        ' The status update runs even if the performance monitoring step above has
                        ' already cleared success.
                        If Not UpdateStatusOnServer(connection) Then success = False : failMessage = "UpdateStatusOnServer failed."

                        '----------------------------------------
                        'Handle Requested State Changes
                        '----------------------------------------

                        If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_ConnectionError OrElse
                                l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFull OrElse
                                l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_DatabaseFail OrElse
                                l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_Memory OrElse
                                l_Status_LocalState = clsDPComputer.ComputerStateEnum.Hibernating_ComputerLimit Then
                            ' All five hibernating states share one handler. This step and the
                            ' requested-state step below are not gated on success.
                            DoServerProcessing_HandleHibernation(connection)
                        End If

                        ' The requested-state handler runs only when a computer record is loaded
                        ' and a state other than None is requested.
                        If Not l_MyComputerRecord Is Nothing AndAlso l_MyComputerRecord.RequestedState <> clsDPComputer.RequestedStateEnum.None Then
                            DoServerProcessing_HandleRequestedState(connection)
                        End If

                        '----------------------------------------
                        'Delete objects if needed
                        '----------------------------------------

                        If success Then
                            threadController.SetStatusText("Check For Deleting")
                            ' A failure in this and the later check steps only records
                            ' failMessage. success, and therefore the loop, is left unchanged by
                            ' these steps.
                            If Not DoServerProcessing_CheckForDeleteObjects(connection) Then failMessage = "CheckForDeleteObjects failed."
                        End If

                        '----------------------------------------
                        'Check for garbage collection
                        '----------------------------------------

                        If success Then
                            threadController.SetStatusText("Check For Garbage Collection")
                            If Not DoServerProcessing_CheckForGarbageCollection(connection) Then failMessage = "CheckForGarbageCollection failed."
                        End If

                        '----------------------------------------
                        'Reset PausedUntilIdle State if appropriate
                        '----------------------------------------

                        If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_PausedUntilIdle AndAlso Performance_IsIdle(15) Then
                            SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Waiting)
                        End If

                        '----------------------------------------
                        'Determine whether or not we can do any work
                        '----------------------------------------

                        If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Processing OrElse
                                l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Waiting Then

                            '----------------------------------------
                            'Check for data cleaning state
                            '----------------------------------------

                            If success Then
                                threadController.SetStatusText("Check For Cleaning")
                                If Not DoServerProcessing_CheckForDataCleaning(connection) Then failMessage = "CheckForDataCleaning failed."
                            End If

                            '----------------------------------------
                            'Check for update scores state
                            '----------------------------------------

                            If success Then
                                threadController.SetStatusText("Check To Update Scores")
                                If Not DoServerProcessing_CheckForUpdateScores(connection) Then failMessage = "CheckForUpdateRankings failed."
                            End If

                            '----------------------------------------
                            'Check for calculate potentials state
                            '----------------------------------------

                            If success Then
                                threadController.SetStatusText("Check To Calculate Potentials")
                                If Not DoServerProcessing_CheckForCalculatePotentials(connection) Then failMessage = "CheckForCalculatePotentials failed."
                            End If

                            '----------------------------------------
                            'Check For Task Generation
                            '----------------------------------------
                            If success Then
                                threadController.SetStatusText("Check For Task Generation")
                                If Not DoServerProcessing_CheckForTaskGeneration(connection) Then failMessage = "CheckForTaskGeneration failed."
                            End If

                            '----------------------------------------
                            'Check For Task Evolution
                            '----------------------------------------
                            If success Then
                                threadController.SetStatusText("Check For Task Evolution")
                                If Not DoServerProcessing_CheckForTaskEvolution(connection) Then failMessage = "CheckForTaskEvolution failed."
                            End If

                            '----------------------------------------
                            'Check For Available Work
                            '----------------------------------------
                            If success Then
                                threadController.SetStatusText("Check For Available Work")
                                If Not DoServerProcessing_CheckForAvailableWorkUnits(connection) Then failMessage = "CheckForAvailableWorkUnits failed."
                            End If

                            '----------------------------------------
                            'Check For Triggered Alerts
                            '----------------------------------------

                            If success Then
                                threadController.SetStatusText("Check For Triggered Actions")
                                If Not DoServerProcessing_MonitorAlerts(connection) Then failMessage = "MonitorAlerts failed."
                            End If

                        End If

                        ' Active threads move Waiting to Processing, and having none moves
                        ' Processing back to Waiting. Any other state is left alone, which is how
                        ' the engine shows whether it is working.
                        If clsDPThreadController.HaveActiveThreads() Then
                            If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Waiting Then
                                SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Processing)
                            End If
                        Else
                            'there are no active comp threads
                            If l_Status_LocalState = clsDPComputer.ComputerStateEnum.Connected_Processing Then
                                SetEngineState(clsDPComputer.ComputerStateEnum.Connected_Waiting)
                            End If
                        End If

                    Catch ex As Exception
                        ' An exception inside a cycle ends the loop on the next condition check.
                        ' The connection is still closed by the Finally block.
                        success = False
                        failMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodInfo.GetCurrentMethod, "connection")
                    Finally
                        Database_CloseConnectionIfNeeded(connection, connectionOpened)
                    End Try
                Else
                    ' A failed connection open ends the loop rather than retrying on the next
                    ' pass.
                    success = False : failMessage = "Could not get connection."
                End If

                threadController.SetStatusText("")

                ' Sleeps once per pass, including after a failure, before the loop condition is
                ' checked again.
                General_Status_Sleep(1)

            End While

        Catch ex As Exception
            success = False
            failMessage = clsDPMessage.GenerateExceptionMessageText(ex, MethodInfo.GetCurrentMethod)
        Finally
            ' A failure in HandleThreadExit overwrites the result only if the thread had not
            ' already failed, so the earlier, more specific failMessage is kept.
            If Not threadController.HandleThreadExit() AndAlso success Then
                success = False : failMessage = "HandleThreadExit failed."
            End If
        End Try

        ' Passing success OrElse StopRequested means the helper receives True whenever a stop was
        ' requested, even if a step failed during that run.
        General_GenerateFailMessage(success OrElse threadController.StopRequested, MethodInfo.GetCurrentMethod, failMessage)

    End Sub

#End Region

End Module
