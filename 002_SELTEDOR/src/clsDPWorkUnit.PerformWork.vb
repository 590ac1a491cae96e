' Runs one work unit of a processing task against the database and records the outcome as the work
' unit's state. PerformWork opens a connection for a pre-check, validates the owning experiment
' and the data, and closes that connection. It then dispatches on the processing type to a handler
' that opens its own connection, and afterwards reopens a connection to set Completed, Failed or
' Pending. The function and input-projection handlers first call VerifyColumns, then run OpenData,
' a read-process-write-advance row loop, and CloseData on m_Data. They share m_Data, m_Task,
' m_State, m_TemporalBuffer and m_Projection.
Imports System.Data.SqlClient
Imports JALDATIX
Imports JALDATIX.DimensionReduction

Partial Friend Class clsDPWorkUnit
    Inherits clsDPCalculationObject
#Region "Constants"
#End Region

#Region "Shared Variables"

#End Region

#Region "Properties - Unsaved State"
#Region "Member Variables"

#End Region
#End Region

#Region "Constructor/Destructor/Initialize"
#End Region

#Region "Standard Methods"
#End Region

#Region "Public Properties"
#End Region


#Region "Public Methods"
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Checks that the column definitions fit the processing and prepares the output side,
    ''' returning False with a fail message otherwise. Later checks overwrite message, so only the
    ''' last failing check is reported. The input and desired checks both run even after an earlier
    ''' one fails. Output generation, the desired/output match and the table clear run only while
    ''' success is still True. Example with a minimum of 2 and a maximum of 5 inputs: 0 inputs gives
    ''' "No inputs defined.", 1 gives "Minimum inputs not specified." and 6 gives "Maximum inputs
    ''' exceeded."
    ''' </summary>
    Protected Function VerifyColumns(Optional ByVal needsInputs As Boolean = True, Optional ByVal needsOutputs As Boolean = True, Optional ByVal needsDesired As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Const MethodName As String = "clsDPWorkUnit.VerifyColumns"

        Dim success As Boolean = True
        Dim message As String = ""

        ' Loading the column definitions must come first, because every later check reads its
        ' counts from m_Data.
        If Not Storage_InitializeData(False, connection) Then success = False : message = "Could not load columns."

        If success Then
            If needsInputs Then
                If m_Data.NumberOfInputs = 0 Then
                    success = False
                    message = "No inputs defined."
                ElseIf m_Data.NumberOfInputs < MinimumNumberOfInputs() Then
                    success = False
                    message = "Minimum inputs not specified."
                ElseIf MaximumNumberOfInputs() > 0 AndAlso m_Data.NumberOfInputs > MaximumNumberOfInputs() Then
                    success = False
                    message = "Maximum inputs exceeded."
                End If
            End If

            If needsDesired Then
                If m_Data.NumberOfDesired = 0 Then
                    success = False
                    message = "No desired defined."
                End If
            End If

            If needsOutputs Then
                If success Then
                    ' Output columns are generated before outputs are counted, so the
                    ' desired/output comparison below sees the generated count. The last flag
                    ' tells the generator whether this is neural processing or a partial model
                    ' combiner. Within this method, only this failure also sets
                    ' m_HaveLocalGeneralError.
                    If Not (m_Data.GenerateOutputColumns(NumberOfOutputs, m_TaskID, CInt(ExperimentID(True, connection)), CInt(ProjectID()), (IsNeuralProcessing() OrElse IsPartialModelCombiner()), connection)) Then
                        success = False
                        message = "Could not generate output columns."
                        m_HaveLocalGeneralError = True
                    End If
                End If
            End If

            If success Then
                If needsDesired Then
                    If needsOutputs Then
                        ' Each desired column must pair with one output column, so 2 desired and 3
                        ' outputs fails. The check applies only when the caller asked for both.
                        If m_Data.NumberOfDesired <> m_Data.NumberOfOutputs Then
                            success = False
                            message = "Number of outputs does not equal number of desired."
                        End If
                    End If
                End If
            End If

            If success Then
                If needsOutputs Then
                    ' Clearing happens last so that a failing check above never empties an
                    ' existing output table.
                    If Not (m_Data.ClearOutputTable(connection)) Then
                        success = False
                        message = "Could not clear output table."
                    End If
                End If
            End If
        End If

        ' The caller only gets the Boolean; the reason text reaches the message log through
        ' GenerateFailMessage.
        GenerateFailMessage((success), System.Reflection.MethodBase.GetCurrentMethod(), message, "")

        Return (success)

    End Function

    ''' <summary>
    ''' Decides whether the owning experiment allows this unit to run now. Units with m_TaskID of
    ''' zero or less have no task to check and always pass. A deleted experiment sets isDeleted and
    ''' fails, and a paused or halted one fails without setting isDeleted. A task that cannot be
    ''' loaded also fails without isDeleted, which PerformWork handles like a pause by resetting the
    ''' unit to Pending.
    ''' </summary>
    Public Function OwnerStateValidForProcessing(Optional ByRef isDeleted As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' Reset first so a caller reusing the ByRef variable never sees a stale True, including
        ' when m_TaskID is not positive.
        isDeleted = False

        If m_TaskID > 0 Then  'When m_TaskID is >0 weight training is possible (only from clsDPTask, not clsDPModel)
            If Storage_LoadTask(connection) Then
                If m_Task.ExperimentState = clsDPExperiment.ExperimentStateEnum.Deleted Then
                    isDeleted = True
                    success = False
                ElseIf m_Task.ExperimentState = clsDPExperiment.ExperimentStateEnum.Paused OrElse m_Task.ExperimentState = clsDPExperiment.ExperimentStateEnum.Halted Then
                    success = False
                End If
                ' On any refusal, the experiment's tasks are paused unless this task is already in
                ' Paused_FirstPass or Paused_SecondPass.
                If success = False Then
                    If m_Task.TaskState <> clsDPTask.TaskStateEnum.Paused_FirstPass AndAlso m_Task.TaskState <> clsDPTask.TaskStateEnum.Paused_SecondPass Then
                        'This is needed to set the tasks before this one, which are currently paused.
                        Call Database_PauseOrResumeTasksForExperimentID(CInt(ExperimentID(False, Nothing)), True, connection)
                    End If
                End If
            Else
                ' A task that cannot be loaded counts as not ready, but isDeleted stays False.
                success = False
            End If
        End If


        Return (success)

    End Function

    ''' <summary>
    ''' Entry point for running the unit on a worker thread. It returns True only when the pre-check
    ''' passed, the handler succeeded and the final state was stored. The pre-check and post-check
    ''' each open and close their own connection, and each handler opens its own, so no connection
    ''' spans the long-running processing step.
    ''' </summary>
    Public Function PerformWork(ByVal threadController As clsDPThreadController) As Boolean
        Const MethodName As String = "clsDPWorkUnit.PerformWork"

        'Depends on the weight files already existing in the database

        Dim saveProgressMessage As String = ""

        ' The status line shows the unit's report text while it runs; the same saveProgressMessage
        ' variable is put back as the status text at the end.
        threadController.SetStatusText("Perform " & ReportString, saveProgressMessage, clsDPThreadController.StateEnum.Running)

        Dim success As Boolean = True
        Dim message As String = ""

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing                'Cannot be shared among threads
        Dim needsCloseConnection As Boolean = False
        Dim ownerIsDeleted As Boolean = False
        Dim deferExecution As Boolean = False

        ' Opens the pre-check connection, which is closed in the Finally below before any
        ' processing begins.
        If Database_OpenConnectionIfNeeded(connection, needsCloseConnection, True, True, "", 0) Then
            Try

                'pre-check

                If m_State <> WorkUnitStateEnum.Running Then
                    ' Only a unit already marked Running may proceed; any other state is a
                    ' failure, and the state's name goes into the message.
                    success = False : message = "Current work unit state is " & WorkUnitStateEnumString(m_State)
                Else
                    ' When the owner is not ready, success stays True, but the unit is moved to
                    ' Failed for a deleted experiment or back to Pending otherwise.
                    If Not OwnerStateValidForProcessing(ownerIsDeleted, connection) Then
                        If ownerIsDeleted Then
                            If Not SetState(WorkUnitStateEnum.Failed, connection, "Experiment Deleted", False) Then message &= " Could not reset state to failed for deleted experiment."
                        Else
                            Call GenerateMessage("Reseting work unit to pending on experiment state.", clsDPMessage.MessageSeverity.Severity_Warning, True)
                            If Not SetState(WorkUnitStateEnum.Pending, connection, "", True) Then message &= " Could not reset state to pending."
                        End If
                    Else
                        ' Loads the data definition so that m_Data.IsDataAvailable can be tested;
                        ' a load failure marks the unit Failed.
                        If Not Storage_InitializeData(False, connection) Then
                            success = False : message = "Could not load data definition."
                            If Not SetState(WorkUnitStateEnum.Failed, connection, "Initialize Data Failed", True) Then message &= " Could not set state to failed."
                        Else
                            ' Missing input data is not counted as a failure here: success stays
                            ' True and the unit is marked Invalidated.
                            If Not m_Data.IsDataAvailable Then
                                If Not SetState(WorkUnitStateEnum.Invalidated, connection, "Input data not available", True) Then message = " Could not reset state to invalidated."
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                success = False : message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "connection", "")
            Finally
                ' Always closes the pre-check connection, even after an exception, and clears the
                ' variable so the post-check opens a fresh one.
                Call Database_CloseConnectionIfNeeded(connection, needsCloseConnection, True)
                connection = Nothing
            End Try
        Else
            success = False
            message = "Could not get connection."
            m_HaveLocalGeneralError = True
        End If

        ' Processing needs both a clean pre-check and m_State still being Running; the owner-state
        ' and data-availability branches call SetState without clearing success.
        If success AndAlso m_State = WorkUnitStateEnum.Running Then
            Try
                ' Lets the thread controller reach this unit while a handler runs; the Finally
                ' clears it again even when the handler throws.
                If threadController IsNot Nothing Then threadController.AssociatedWorkUnit = Me

                ' Dispatches by processing type. Internal support functions go by their internal
                ' type, internal or DLL functions go to input projection or plain row functions,
                ' and both neural DLL types go to either the subtask combiner or the neural run.
                Select Case ProcessingType()
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support
                        Select Case InternalProcessingType()
                            Case clsDPProcessingDefinition.InternalProcessingEnum.NeuralPotential
                                If Not (PerformWork_NeuralPotential(threadController)) Then
                                    success = False : message = "PerformWork_NeuralPotential failed."
                                End If
                            Case clsDPProcessingDefinition.InternalProcessingEnum.PartialModelCombiner
                                If Not (PerformWork_PartialModelCombiner(threadController)) Then
                                    success = False : message = "PerformWork_PartialModelCombiner failed."
                                End If
                            Case Else
                                success = False : message = "Unknown hidden function."
                        End Select
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal, clsDPProcessingDefinition.ProcessingTypeEnum.Function_External_DLL
                        ' Input projection has its own handler because it loads and trains a
                        ' projection over the training rows before writing any output, unlike the
                        ' per-row function path.
                        If IsInputProjection(connection) Then
                            If Not (PerformWork_InputProjection(threadController)) Then
                                success = False : message = "PerformWork_InputProjection failed."
                            End If
                        Else
                            If Not (PerformWork_Function(threadController)) Then
                                success = False : message = "PerformWork_Function failed."
                            End If
                        End If
                    Case clsDPProcessingDefinition.ProcessingTypeEnum.Neural_Internal_CSWDLL, clsDPProcessingDefinition.ProcessingTypeEnum.Neural_External_CSWDLL
                        ' This comparison relies on the order of the TaskStateEnum values: once
                        ' the task has reached Complete_FirstPass or any later state, this unit
                        ' combines subtask results instead of running the neural DLL.
                        If m_Task.TaskState >= clsDPTask.TaskStateEnum.Complete_FirstPass Then
                            'Combine the subtasks
                            If Not (PerformWork_Neural_SubtaskCombiner(threadController)) Then
                                success = False : message = "PerformWork_Neural_MultipassCombiner failed."
                            End If
                        Else
                            ' deferExecution is passed as a variable and tested afterwards; when
                            ' it comes back True, the post-check returns the unit to Pending
                            ' instead of marking it Failed.
                            If Not (PerformWork_Neural_CSWDLL(threadController, deferExecution)) Then
                                success = False : message = "PerformWork_Neural_CSWDLL failed."
                                If deferExecution Then message &= " (deferExecution true)"
                            End If
                        End If
                    Case Else
                        success = False : message = "Unknown processing type."
                End Select
            Catch ex As Exception
                success = False : message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
            Finally
                If threadController IsNot Nothing Then threadController.AssociatedWorkUnit = Nothing
            End Try

            'post-check
            If Database_OpenConnectionIfNeeded(connection, needsCloseConnection, True, True, "", 0) Then
                Try
                    'Do not change state if stoppped (or halted w/o being computed (deferExecution)
                    If threadController.StopRequested(False) OrElse deferExecution Then
                        If Not SetState(WorkUnitStateEnum.Pending, connection, "", True) Then
                            success = False : message = "Could not reset state to pending."
                        End If
                    Else
                        ' State is finalised here only for units with a task; other units keep
                        ' whatever state the handler left.
                        If m_TaskID > 0 Then
                            ' The task is refreshed from storage before the final state is
                            ' written; if the refresh fails, the unit goes back to Pending rather
                            ' than to Completed or Failed.
                            If m_Task.Storage_Refresh(connection) Then
                                If success Then
                                    If Not SetState(WorkUnitStateEnum.Completed, connection, "", True) Then
                                        success = False : message = "Could not set state to completed."
                                    End If
                                Else
                                    ' On failure the handler's message is kept and the
                                    ' state-setting problem is appended, rather than replacing it.
                                    If Not SetState(WorkUnitStateEnum.Failed, connection, "Perform Work Failed", True) Then message &= " Could not set state to failed."
                                End If
                            Else
                                success = False : message = "Could not access task for completion."
                                If Not SetState(WorkUnitStateEnum.Pending, connection, "Could not access task", True) Then message &= " Could not reset state to pending."
                            End If
                        End If
                    End If
                Catch ex As Exception
                    success = False : message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "connection2", "")
                Finally
                    Call Database_CloseConnectionIfNeeded(connection, needsCloseConnection, True)
                    connection = Nothing
                End Try
            Else
                success = False
                message = "Could not get connection."
                m_HaveLocalGeneralError = True
            End If
        End If

        ' Restores the status text saved at the start.
        threadController.SetStatusText(saveProgressMessage, "", clsDPThreadController.StateEnum.Running)

        ' A requested stop is passed as success for reporting purposes, while the return value
        ' still carries the real outcome.
        GenerateFailMessage(((success) OrElse (threadController.StopRequested(False))), System.Reflection.MethodBase.GetCurrentMethod(), message, "")

        Return (success)

    End Function

    ''' <summary>
    ''' Runs an internal row function over every input row. Each row is read, optionally pushed into
    ''' the temporal buffer, computed by CalculateRow_Function and written, and then the row pointer
    ''' is advanced and progress updated. External function DLLs are refused after column
    ''' verification. The loop ends at end of data, on the first failure, or on a stop request.
    ''' </summary>
    Public Function PerformWork_Function(ByVal threadController As clsDPThreadController) As Boolean
        Const MethodName As String = "clsDPWorkUnit.PerformWork_Function"

        Dim success As Boolean = True
        Dim message As String = ""

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing                'Cannot be shared among threads
        Dim needsCloseConnection As Boolean = False
        If Database_OpenConnectionIfNeeded(connection, needsCloseConnection, True, True, "", 0) Then
            Try
                ' Inputs and outputs are required but desired columns are not; this call also
                ' generates and clears the output columns before any row is written.
                If Not (VerifyColumns(True, True, False, connection)) Then
                    success = False
                    message = "Verify columns failed."
                End If
                If success Then
                    If ProcessingType(connection) = clsDPProcessingDefinition.ProcessingTypeEnum.Function_External_DLL Then
                        success = False
                        message = "External function DLL's not supported yet."
                    End If
                End If

                Dim temporalSize As Integer = 0
                ' Sequential functions keep a window of past values. TemporalBufferSize returns -1
                ' for an unknown function, 0 for no window, or otherwise the window length.
                If m_ProcessingDefinition.InputMustBeSequential Then
                    temporalSize = CInt(m_Task.TemporalBufferSize(connection))
                    If temporalSize = -1 Then
                        success = False
                        message = "Unknown temporal function."
                    ElseIf temporalSize > 0 Then
                        ' ReDim with upper bound temporalSize gives temporalSize + 1 slots, so a
                        ' size of 3 holds the current value plus three previous ones in slots 0 to
                        ' 3. Every slot starts at Double.MaxValue, the same value later stored for
                        ' null input, so unfilled history and null values look alike.
                        ReDim m_TemporalBuffer(temporalSize)
                        Dim i As Integer
                        For i = 0 To temporalSize
                            m_TemporalBuffer(i) = Double.MaxValue
                        Next i
                    End If
                End If

                If success Then
                    ' Opens the data in the mode for writing function outputs; CloseData in the
                    ' Finally below pairs with this open.
                    If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.GenerateFunctionOutputs, connection) Then
                        Dim lastOperation As String = "init"
                        Try
                            ' This form of the end-of-data test is passed message, whose text is
                            ' then prefixed with "Missing data: "; the loop below uses the form
                            ' without a message.
                            If m_Data.HaveInputDataPastEndOfData(message) Then
                                success = False
                                message = "Missing data: " & message
                            Else
                                Do While Not m_Data.HaveInputDataPastEndOfData() AndAlso success AndAlso Not threadController.StopRequested(False)
                                    'Do the read, process,write sequence
                                    lastOperation = "ReadInputData_OneRow"
                                    If m_Data.ReadInputData_OneRow(connection) Then
                                        If temporalSize > 0 Then
                                            Dim i As Integer
                                            ' Shifts the history one slot older and drops the
                                            ' oldest value. With size 3, slot 3 takes slot 2, slot
                                            ' 2 takes slot 1 and slot 1 takes slot 0, and then
                                            ' slot 0 is filled from the current row.
                                            For i = temporalSize To 1 Step -1
                                                m_TemporalBuffer(i) = m_TemporalBuffer(i - 1)
                                            Next i
                                            ' A null first input stores the Double.MaxValue marker
                                            ' instead of a value.
                                            If m_Data.CurrentInputValueIsNull(1) Then
                                                m_TemporalBuffer(0) = Double.MaxValue
                                            Else
                                                If InternalProcessingType(connection) <> clsDPProcessingDefinition.InternalProcessingEnum.Temporal_CrossingData Then
                                                    m_TemporalBuffer(0) = m_Data.CurrentInputValue(1)
                                                ElseIf m_Data.CurrentInputValueIsNull(2) Then
                                                    m_TemporalBuffer(0) = Double.MaxValue
                                                Else
                                                    ' For crossing data the slot holds the sign of input
                                                    ' 1 minus input 2: inputs 5 and 7 store -1, inputs 7
                                                    ' and 5 store 1, and equal inputs store 0. A null
                                                    ' second input stores the marker instead.
                                                    m_TemporalBuffer(0) = Math.Sign(m_Data.CurrentInputValue(1) - m_Data.CurrentInputValue(2))
                                                End If
                                            End If
                                        End If

                                        ' lastOperation names the step that is running, so an
                                        ' exception message identifies where it happened.
                                        lastOperation = "Function #" & InternalProcessingType()
                                        If Not (Me.CalculateRow_Function()) Then
                                            success = False : message = lastOperation & " failed."
                                        End If

                                        If success Then
                                            lastOperation = "WriteOutputData_OneRow"
                                            ' A row is written only after its function succeeded;
                                            ' a failing function that set no message of its own
                                            ' gets a generic one.
                                            If Not m_Data.WriteOutputData_OneRow(connection) Then
                                                success = False : message = "WriteOutputData_OneRow failed."
                                            End If
                                        ElseIf message = "" Then
                                            message = "PerformWorkForRow failed."
                                        End If

                                        If success Then
                                            lastOperation = "AdvanceCurrentRow"
                                            ' Advancing comes after the write so the next pass
                                            ' reads the following row; progress uses the data
                                            ' object's row percent.
                                            If m_Data.AdvanceCurrentRow() Then
                                                If Not UpdatePercentComplete(m_Data.CurrentRowPercent, connection) Then
                                                    success = False
                                                    message = "UpdatePercentComplete failed."
                                                End If
                                            Else
                                                success = False
                                                message = "AdvanceCurrentRow failed."
                                            End If
                                        End If
                                    Else
                                        success = False
                                        message = "ReadInputData_OneRow failed."
                                    End If
                                Loop

                            End If
                        Catch ex As Exception
                            success = False
                            message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), lastOperation, "")
                        Finally
                            ' The first argument tells CloseData whether the pass ended without a
                            ' failure or a stop. A close failure is reported only when nothing
                            ' failed earlier, so an earlier message is never replaced.
                            If Not m_Data.CloseData((success AndAlso Not threadController.StopRequested(False)), True, connection) Then
                                If success Then
                                    success = False
                                    message = "Could not close data files."
                                End If
                            End If
                        End Try
                    Else
                        success = False
                        message = "Could not open data files."
                    End If
                End If
            Catch ex As Exception
                success = False : message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "connection", "")
            Finally
                ' The connection opened at the start of the method is always closed, even after an
                ' exception.
                Call Database_CloseConnectionIfNeeded(connection, needsCloseConnection, True)
            End Try
        Else
            success = False
            message = "Could not get connection."
            m_HaveLocalGeneralError = True
        End If

        GenerateFailMessage((success), System.Reflection.MethodBase.GetCurrentMethod(), message, "")

        Return (success)

    End Function

    ''' <summary>
    ''' Reduces the inputs to fewer output dimensions in three passes over the data. First it loads
    ''' training exemplars into m_Projection, then it trains the projection and stores its weights
    ''' on the task, and finally it recalls every row through the trained projection and writes the
    ''' result. Progress spans three thirds: loading, training and recall. Success requires at least
    ''' one exemplar loaded and at least one row written.
    ''' </summary>
    Protected Function PerformWork_InputProjection(ByVal threadController As clsDPThreadController) As Boolean
        Const MethodName As String = "clsDPWorkUnit.PerformWork_InputProjection"

        Dim success As Boolean = True
        Dim message As String = ""
        ' Counts the rows recalled; zero rows is treated as a failure even when every step
        ' returned True.
        Dim nOutputRecalled As Integer = 0

        Dim connection As clsDPDatabaseConnectionWrapper = Nothing                'Cannot be shared among threads
        Dim needsCloseConnection As Boolean = False
        If Database_OpenConnectionIfNeeded(connection, needsCloseConnection, True, True, "", 0) Then
            Try
                If Not (VerifyColumns(True, True, False, connection)) Then
                    success = False
                    message = "Verify columns failed."
                End If
                If success Then
                    ' A projection must reduce the dimension: 10 inputs to 3 outputs is accepted,
                    ' while 3 to 3 or 3 to 5 is refused.
                    If NumberOfInputs(connection) <= NumberOfOutputs(connection) Then
                        success = False
                        message = "Input projection requested for " & NumberOfInputs(connection) & " inputs and " & NumberOfOutputs(connection) & " outputs."
                    End If
                End If

                Dim nTrain As Integer = 0
                If success Then
                    ' Under leave-N-out allocation every row not set aside counts for training, so
                    ' 1000 rows with 100 set aside gives 900. Otherwise only the Training set is
                    ' counted.
                    If DataAllocation(connection).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
                        nTrain = NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.All, True, threadController, connection, 0) - NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.SetAside, True, threadController, connection, 0)
                    Else
                        nTrain = NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, threadController, connection, 0)
                    End If
                    If nTrain = 0 Then
                        success = False
                        message = "No training set defined."
                    End If
                End If
                If success Then
                    ' A single output buffer, sized to the output count, is reused for every
                    ' recalled row.
                    Dim outValues As Double() = New Double(NumberOfOutputs() - 1) {}

                    If Not Projection_Initialize(InputProjectionAlgorithm(), NumberOfInputs(), NumberOfOutputs(), "", "") Then
                        success = False : message = "Could not initialize projection.)"
                    Else
                        ' Tells the projection how many exemplars to expect before any are fed.
                        m_Projection.SetNumberOfExemplars(nTrain)

                        'Algorithm options:
                        Select Case InputProjectionAlgorithm()
                            ' K-means and PCA keep the projection's defaults; LLE, MDS and SOM get
                            ' the fixed parameter values set here.
                            Case ProjectionAlgorithmType.KMean
                            Case ProjectionAlgorithmType.LLE
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.LLE_NUM_OF_NEIGHBORS, 6.0)
                            Case ProjectionAlgorithmType.MDS
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.MDS_SIMILARITY_TYPE, 1.0)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.MDS_SA_SEED, 1.0)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.MDS_SA_MAXITERATIONS, 100.0)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.MDS_SA_MOVESPERTEMP, 10.0)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.MDS_SA_TERMINATIONTYPE, 3.0)
                            Case ProjectionAlgorithmType.PCA
                            Case ProjectionAlgorithmType.SOM
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.SOM_GRID_DEPTH, 3.0)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.SOM_SHAPE_RADIUS, 3.0)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.SOM_INIT_LEARNING_RATE, 0.1)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.SOM_INIT_SIGMA, 8.0)
                                m_Projection.SetParameter(SELTEDOR.DimensionReduction.ParameterListKey.SOM_TOTAL_EPOCHS, 100.0)
                        End Select

                        Dim i As Integer = 0
                        Dim lastOperation As String = ""
                        If success Then
                            ' The load pass opens the data in PrescanInputsAndDesired mode and
                            ' closes it in the Finally with False as the second argument, whereas
                            ' the recall pass passes True.
                            If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.PrescanInputsAndDesired, connection) Then
                                Try
                                    ' This form of the end-of-data test is passed lastOperation,
                                    ' whose text is reported if no exemplar was loaded.
                                    Do While Not m_Data.HaveInputDataPastEndOfData(lastOperation) AndAlso success AndAlso Not threadController.StopRequested(False)
                                        If m_Data.ReadInputData_OneRow(connection) Then
                                            Dim allocationSet As clsDPDataAllocation.DataAllocationSetEnum = m_Data.DataAllocationSetForCurrentRow(0, 0, connection)
                                            ' Rows from Training or CrossVal are fed, plus Testing
                                            ' rows when leave-N-out allocation is used; all other
                                            ' rows are read and skipped.
                                            If allocationSet = clsDPDataAllocation.DataAllocationSetEnum.Training OrElse allocationSet = clsDPDataAllocation.DataAllocationSetEnum.CrossVal OrElse (allocationSet = clsDPDataAllocation.DataAllocationSetEnum.Testing AndAlso DataAllocation(connection).AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut) Then
                                                ' This is a training-mode feed with no output
                                                ' buffer. i is the exemplar index and advances only
                                                ' for fed rows, so after the loop it equals the
                                                ' number of exemplars loaded. A positive return code
                                                ' is a failure; zero or a negative code is accepted.
                                                Dim rc As Integer = m_Projection.FeedExemplar(m_Data.CurrentInputDataArray, Nothing, i, True)
                                                If rc > 0 Then
                                                    success = False
                                                    message = "Loading input arrays failed rc=" & rc
                                                End If
                                                i += 1
                                            End If
                                            If success Then
                                                If m_Data.AdvanceCurrentRow() Then
                                                    ' Loading fills the first third of progress, so a
                                                    ' row percent of 0.5 reports 0.5 / 3, about 0.167.
                                                    ' The result of UpdatePercentComplete becomes
                                                    ' success directly, without a message of its own.
                                                    success = UpdatePercentComplete((m_Data.CurrentRowPercent / 3.0), connection)
                                                Else
                                                    success = False
                                                    message = "Could not advance input reading."
                                                End If
                                            End If
                                        Else
                                            success = False
                                            message = "Could not read input files for training."
                                        End If
                                    Loop
                                    ' A stop during loading counts as a failure here, so training
                                    ' never starts on a partial load.
                                    If threadController.StopRequested(False) Then
                                        success = False
                                        message = "Stop requested during data load."
                                    End If
                                Catch ex As Exception
                                    success = False : message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "training", "")
                                Finally
                                    If Not m_Data.CloseData(((success) AndAlso (Not threadController.StopRequested(False))), False, connection) Then
                                        If success Then message = "Could not close data files after training." : success = False
                                    End If
                                End Try
                            Else
                                success = False
                                message = "Could not open data files for training."
                            End If
                        End If

                        ' No rows matched the allocation sets; lastOperation carries the text from
                        ' the end-of-data test.
                        If success AndAlso i = 0 Then
                            success = False
                            message = "Input data not found: " & lastOperation
                        End If

                        If success Then
                            ' Training reports through UpdatePercentCompleteFromSubfunction into the middle third of
                            ' the range, starting at 0.33 and spanning 0.33.
                            m_SubfunctionProgressOffset = 0.33
                            m_SubfunctionProgressSize = 0.33

                            ' Train reports its progress back through
                            ' UpdatePercentCompleteFromSubfunction, using the offset and size set
                            ' just above; a positive return code is a failure.
                            Dim rc As Integer = m_Projection.Train(threadController, AddressOf UpdatePercentCompleteFromSubfunction)
                            If rc > 0 Then
                                success = False
                                message = "Training failed rc=" & rc
                            End If
                        End If

                        ' Weights are stored on the task only after training finished without a
                        ' stop; an empty weight string counts as a failure.
                        If success AndAlso Not threadController.StopRequested(False) Then
                            Dim weights As String = m_Projection.GetWeightString()
                            If weights <> "" Then
                                If Not (m_Task.SetWeightString(weights, connection)) Then
                                    success = False
                                    message = "Could not store projection weights."
                                End If
                            Else
                                success = False
                                message = "Could not get projection weights."
                            End If
                        ElseIf success Then
                            ' A stop during training is turned into a failure so that recall is
                            ' skipped.
                            success = False : message = "Stop requested during train."
                        End If

                        If success Then
                            ' The recall pass opens the data in the same output-writing mode that
                            ' PerformWork_Function uses.
                            If m_Data.OpenData(clsDPProcessingData.ProcessingTypeEnum.GenerateFunctionOutputs, connection) Then
                                Try

                                    Do While Not m_Data.HaveInputDataPastEndOfData() AndAlso success AndAlso Not threadController.StopRequested(False)
                                        'Do the read, process,write sequence
                                        If m_Data.ReadInputData_OneRow(connection) Then
                                            ' A recall-mode feed at index 0 writes the projected
                                            ' values for this row into outValues.
                                            Dim rc As Integer = m_Projection.FeedExemplar(m_Data.CurrentInputDataArray, outValues, 0, False)
                                            If rc > 0 Then
                                                success = False
                                                message = "Recall failed with RC=" & rc
                                            Else
                                                nOutputRecalled += 1
                                                ' The projected values go into the output buffer,
                                                ' then to the output data, and then the row
                                                ' advances; if any step fails, the loop ends with
                                                ' that step's own message.
                                                If m_Data.SetCurrentOutputDataArray(outValues, False, connection) Then
                                                    If m_Data.WriteOutputData_OneRow(connection) Then
                                                        If m_Data.AdvanceCurrentRow() Then
                                                            ' Recall fills the last third of progress, so a row
                                                            ' percent of 0.5 reports 0.66 + 0.5 / 3, about
                                                            ' 0.827.
                                                            If Not UpdatePercentComplete(0.66 + m_Data.CurrentRowPercent / 3.0, connection) Then
                                                                success = False
                                                                message = "UpdatePercentComplete failed."
                                                            End If
                                                        Else
                                                            success = False
                                                            message = "Could not advance row."
                                                        End If
                                                    Else
                                                        success = False
                                                        message = "Could not write output buffer to output file."
                                                    End If
                                                Else
                                                    success = False
                                                    message = "Could not write output data to output buffer."
                                                End If
                                            End If
                                        Else
                                            success = False
                                            message = "Could not read input files for recall."
                                        End If

                                    Loop
                                    If threadController.StopRequested(False) Then
                                        success = False : message = "Stop requested during recall."
                                    End If
                                    ' Stops are caught just above; this check catches a recall
                                    ' pass that found no input rows at all.
                                    If success AndAlso nOutputRecalled = 0 Then
                                        success = False
                                        message = "No output data produced."
                                    End If
                                Catch ex As Exception
                                    success = False : message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "recall", "")
                                Finally
                                    If Not m_Data.CloseData(((success) AndAlso (Not threadController.StopRequested(False))), True, connection) Then
                                        If success Then message = "Could not close data files after recall." : success = False
                                    End If
                                End Try
                            Else
                                success = False
                                message = "Could not open data files for recall."
                            End If
                        End If

                    End If
                End If
            Catch ex As Exception
                success = False : message = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "connection", "")
            Finally
                Call Database_CloseConnectionIfNeeded(connection, needsCloseConnection, True)
            End Try
        Else
            success = False
            message = "Could not get connection."
        End If

        ' This final guard makes a True return always mean that at least one recalled row was
        ' written.
        If success AndAlso nOutputRecalled = 0 Then
            success = False
            message = "Exiting input projection with success and no rows."
        End If

        ' As in PerformWork, a stop request is treated like success when reporting the message.
        GenerateFailMessage(((success) OrElse (threadController.StopRequested(False))), System.Reflection.MethodBase.GetCurrentMethod(), message, "")

        Return (success)

    End Function

#End Region

End Class
