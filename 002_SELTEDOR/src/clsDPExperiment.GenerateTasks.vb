' Generates candidate processing tasks for an experiment and keeps the flags that mark its best
' model task up to date, working against the database through a shared connection wrapper and a
' thread controller that supplies timeouts and status text. Base task generation runs input by
' input. The top method sets an adaptive cap on input columns. Each input is run against every
' item of its processing list, and each list item builds one-, two- or three-column input
' combinations. Those combinations go to the default-task checks together with all desired
' columns. Other methods build one task that combines the best partial models, a base model over
' all inputs from neural list items, and initial input projections; the last two stop first if any
' processing list needs an update. Each method returns False on failure and hands its message to
' GenerateFailMessage, while a running tasksAdded counter is passed by reference down the chain.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Reflection
Imports System.Xml.Serialization

Partial Friend Class clsDPExperiment
    Inherits clsDPObject

#Region "Base Task Expansion"

    ''' <summary>
    ''' Runs one round of base task generation and records the outcome on the experiment so the next
    ''' round can size itself. tasksAdded is a running total owned by the caller; its value on entry
    ''' is kept so this round's own additions can be counted. A timeout cuts the round short but
    ''' does not by itself make it return False.
    ''' </summary>
    Protected Function ExpandTasks_GenerateBaseTasksFromCurrentInputs(ByRef performedWork As Boolean, ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const currentLogEntryText As String = ""

        Dim logEntryTextLocal As String = "".ToString()

        threadController.SetStatusText("Generate Base Tasks", logEntryTextLocal)

        Dim returnValue As Boolean = True
        Dim failMessageLocal As String = ""

        ' Seconds left when the round starts, stored as the round's allocation once it ends,
        ' because the remaining time will have shrunk by then.
        Dim timeoutSecondsRemainingStart As Double = 0
        If Not (threadController Is Nothing) Then
            timeoutSecondsRemainingStart = threadController.TimeoutSecondsRemaining
        End If

        Dim tasksAddedStart As Integer = tasksAdded

        ' Moves the input cap by 20 from the previous round. If that round neither timed out nor
        ' returned fewer columns than its cap, the cap grows by 20; otherwise it shrinks by 20.
        ' Example: previous cap 60 with no flags gives 80; previous cap 60 flagged TimedOut gives
        ' 40; previous cap 20 flagged LessThanMaxInputs gives 0, which the floor below turns back
        ' into 20.
        Dim maximumInputsLocal As Integer = m_LastTaskGeneration_MaximumInputs
        If ((m_LastTaskGeneration_Flags And TaskGenerationFlagsEnum.TimedOut) = TaskGenerationFlagsEnum.None) AndAlso ((m_LastTaskGeneration_Flags And TaskGenerationFlagsEnum.LessThanMaxInputs) = TaskGenerationFlagsEnum.None) Then
            maximumInputsLocal += 20
        Else
            maximumInputsLocal -= 20
        End If
        If maximumInputsLocal <= 0 Then
            maximumInputsLocal = 20
        End If

        ' Input columns (plain inputs or preprocessing outputs) are fetched with
        ' maximumInputsLocal as an argument, and the returned count is compared with that cap when
        ' the round's flags are written. processingColumnList is created once here and passed down
        ' as a scratch list that each combination step clears and refills.
        Dim inputColumnList As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.LookupOnly_InputOrPreprocessingOutput, ScoreOfTopInputRequiringBaseTasks(connection), 0, maximumInputsLocal, connection, False, True)
        Dim desiredColumnList As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired, 0, 0, 0, connection, False, False)
        Dim processingColumnList As New List(Of clsDPExperimentColumn)
        ' A list of Nothing means the load failed. An empty list means the experiment has no
        ' usable columns yet; only that case is counted with IncrementFailCount and reported with
        ' the experiment state and, if it loads, the project state.
        If (inputColumnList Is Nothing) OrElse (desiredColumnList Is Nothing) Then
            returnValue = False
            failMessageLocal = "Could not load experiment columns."
        ElseIf (inputColumnList.Count = 0) OrElse (desiredColumnList.Count = 0) Then
            returnValue = False
            failMessageLocal = "No cleaned experiment columns are defined."
            failMessageLocal &= " Experiment state: " & ExperimentStateEnumString(m_State)
            If Storage_LoadProject(False, connection) Then
                failMessageLocal &= " Project state: " & clsDPProject.ProjectStateEnumString(m_Project.State)
            End If
            IncrementFailCount(connection)
        Else
            Dim stateAdvancedAnyInput As Boolean = False
            ' Inputs are processed in list order. After a timeout, or once CanExpand turns False,
            ' the remaining inputs are skipped without failing. A failed input does not stop the
            ' loop, so later inputs still run and the round still returns False.
            For inputIndex As Integer = 0 To inputColumnList.Count - 1
                If Not threadController.HasTimedOut Then
                    If CanExpand(False, connection) Then
                        Dim inputIndexStateAdvanced As Boolean = False
                        If Not ExpandTasks_GenerateBaseTasksForInput(inputIndex, inputColumnList, desiredColumnList, processingColumnList, threadController, tasksAdded, inputIndexStateAdvanced, connection) Then
                            returnValue = False
                            failMessageLocal = "ExpandTasks_GenerateBaseTasksForInput failed."
                        End If
                        ' Advances are counted only while no failure has been seen, and the
                        ' summary below is written only when the round succeeded, so the count
                        ' matters only on that path.
                        If returnValue Then
                            If inputIndexStateAdvanced Then stateAdvancedAnyInput = True
                        End If
                    End If
                End If
            Next

            Dim updateText As String = ""
            ' The round's outcome is written only if every input succeeded. The record is locked
            ' and refreshed before the fields change, and the lock is released in Finally even if
            ' HandleChange throws. Failing to get the lock makes the round return False with no
            ' message text.
            If returnValue AndAlso CanExpand(True, connection) Then
                If Me.Storage_RequestRecordLockAndRefresh(connection) Then
                    Try
                        updateText = "Generate: "
                        m_LastTaskGeneration_Time = g_DBAccess.GetDatabaseTime(connection, False)
                        ' CInt rounds to the nearest whole second, and halves go to the even
                        ' number, so 29.5 is stored as 30 and 30.5 is also stored as 30.
                        m_LastTaskGeneration_SecondsAllocated = CInt(timeoutSecondsRemainingStart)

                        updateText = updateText & "AllocSeconds=" & timeoutSecondsRemainingStart
                        updateText = updateText & ", TasksAdded=" & (tasksAdded - tasksAddedStart)

                        m_LastTaskGeneration_MaximumInputs = maximumInputsLocal
                        updateText = updateText & ", MaxInputs=" & maximumInputsLocal

                        ' The flags are rebuilt from None each round, and each flag is added at
                        ' most once. TimedOut and LessThanMaxInputs decide whether the next round
                        ' raises or lowers the cap.
                        m_LastTaskGeneration_Flags = TaskGenerationFlagsEnum.None
                        If threadController.HasTimedOut Then
                            m_LastTaskGeneration_Flags += TaskGenerationFlagsEnum.TimedOut
                            updateText &= ", Timed Out"
                        End If
                        ' The count is compared with the entry value, not with zero, because
                        ' tasksAdded may already hold tasks added by the caller before this round.
                        If tasksAdded = tasksAddedStart Then
                            m_LastTaskGeneration_Flags += TaskGenerationFlagsEnum.NoTasksAdded
                            updateText &= ", No New Tasks"
                        End If
                        If Not stateAdvancedAnyInput Then
                            m_LastTaskGeneration_Flags += TaskGenerationFlagsEnum.NoInputStatesAdvanced
                            updateText &= ", No States Advanced"
                        End If
                        ' Fewer columns than the cap means the cap did not limit the round, so the
                        ' next round lowers it instead of raising it. Example: cap 80 with 35
                        ' columns returned sets LessThanMaxInputs, and the next cap is 60.
                        If inputColumnList.Count < maximumInputsLocal Then
                            m_LastTaskGeneration_Flags += TaskGenerationFlagsEnum.LessThanMaxInputs
                            updateText &= ", Less Than Max Inputs"
                        End If

                        ' HandleChange's result becomes the round's result, so a failed save makes
                        ' the whole round fail even though the flags were already set in memory.
                        returnValue = Me.HandleChange(connection)
                    Catch ex As Exception
                        returnValue = False
                    Finally
                        Me.Storage_ReleaseRecordLock(connection)
                    End Try
                Else
                    ' couldn't get lock
                    returnValue = False
                End If
            End If
        End If

        ' Gives the text held in logEntryTextLocal since the first SetStatusText call back to the
        ' thread controller, closing the status opened at the start of the method.
        threadController.SetStatusText(logEntryTextLocal, currentLogEntryText)

        ' failMessageLocal is still empty when the round fails only because of the lock,
        ' HandleChange or an exception in the summary block.
        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failMessageLocal)

        Return returnValue

    End Function

    ''' <summary>
    ''' Generates base tasks for the input column at inputIndex by running each item of its
    ''' processing list through the per-item combination builder, then marks the column's base tasks
    ''' as generated. An unavailable column is skipped and counts as success. inputStateAdvanced is
    ''' True only when this call set the generated flag.
    ''' </summary>
    Protected Function ExpandTasks_GenerateBaseTasksForInput(ByVal inputIndex As Integer, ByRef inputColumnList As List(Of clsDPExperimentColumn), ByRef desiredColumnList As List(Of clsDPExperimentColumn), ByRef processingColumnList As List(Of clsDPExperimentColumn), ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef inputStateAdvanced As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Const currentLogEntryText As String = ""

        Dim logEntryTextLocal As String = "".ToString()

        threadController.SetStatusText("Generate Base Tasks", logEntryTextLocal)

        Dim returnValue As Boolean = True
        Dim failMessageLocal As String = ""

        ' Reset first so that a skipped or failed input reports no advance to the caller.
        inputStateAdvanced = False

        Dim inputColumn1 As clsDPExperimentColumn = inputColumnList(inputIndex)

        If inputColumn1.IsAvailable Then

            ' The column's own processing list wins when its ID is positive; otherwise the
            ' experiment's list is used.
            Dim listIDLocal As Integer = Me.m_ProcessingListID
            If inputColumn1.ProcessingListID > 0 Then listIDLocal = inputColumn1.ProcessingListID

            Dim listItemQuery As String = clsDPProcessingListItem.QueryStringForListID(listIDLocal, True)
            If listItemQuery <> "" Then
                Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(listItemQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If Not (dataSet Is Nothing) Then
                    Try
                        ' Stops at the first failing list item, on timeout, or once CanExpand
                        ' turns False. A timeout leaves the remaining items for a later round
                        ' without failing.
                        Do While Not dataSet.EOF AndAlso (returnValue AndAlso (Not threadController.HasTimedOut AndAlso Me.CanExpand(False, connection)))
                            Dim listItem As New clsDPProcessingListItem(dataSet)
                            If Not ExpandTasks_GenerateMinimumBaseTasksForInput_ForListItem(listItem, inputIndex, inputColumnList, desiredColumnList, processingColumnList, threadController, tasksAdded, connection) Then
                                returnValue = False
                                failMessageLocal = listItem.ReportString & " failed."
                            End If
                            dataSet.MoveNext()
                        Loop

                        ' The generated flag is set only after a full pass: no failure, no
                        ' timeout, expansion still allowed, the flag not already set and no base
                        ' task variations still waiting for processing. A column cut short by a
                        ' timeout therefore stays unmarked and is processed again by a later
                        ' round.
                        If returnValue AndAlso Not inputColumn1.BaseTasksGenerated AndAlso Not inputColumn1.BaseTaskVariationsRequiredProcessing AndAlso Not threadController.HasTimedOut AndAlso Me.CanExpand(False, connection) Then
                            If Not inputColumn1.SetBaseTasksGenerated(True, connection) Then
                                returnValue = False
                                failMessageLocal = "Could not set base tasks generated flag."
                            Else
                                inputStateAdvanced = True
                            End If
                        End If

                    Catch ex As Exception
                        returnValue = False
                        failMessageLocal = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
                    Finally
                        dataSet.Close()
                        dataSet = Nothing
                    End Try
                Else
                    returnValue = False
                    failMessageLocal = "Could not access processing: " & g_DBAccess.GetLastError
                End If
            Else
                returnValue = False
                failMessageLocal = "Could not create listItemQuery."
            End If
        End If

        threadController.SetStatusText(logEntryTextLocal, currentLogEntryText)

        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failMessageLocal)

        Return returnValue

    End Function

    ''' <summary>
    ''' Builds each input combination of the size given by the definition's minimum number of
    ''' inputs, with inputIndex1 as the first member. Each combination goes with all desired columns
    ''' to ExpandTasks_CheckDefaultTasksForDefAndAllDesired. processingColumnList only ever holds
    ''' the current combination. Failures do not stop the loops; the method keeps going and returns
    ''' False at the end.
    ''' </summary>
    Protected Function ExpandTasks_GenerateMinimumBaseTasksForInput_ForListItem(ByVal listItem As clsDPProcessingListItem, ByVal inputIndex1 As Integer, ByRef inputColumnList As List(Of clsDPExperimentColumn), ByRef desiredColumnList As List(Of clsDPExperimentColumn), ByRef processingColumnList As List(Of clsDPExperimentColumn), ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean


        Dim returnValue As Boolean = True
        Dim failMessageLocal As String = ""


        ' A list item whose definition cannot be loaded fails here, which also ends the caller's
        ' pass over the list.
        If Not (listItem.ProcessingDefinition(connection) Is Nothing) Then

            Dim processingDefinition As clsDPProcessingDefinition = listItem.ProcessingDefinition(connection)

            threadController.SetStatusText("Generate New " & processingDefinition.FullName & " Tasks")

            Dim inputColumnNewData As Boolean = False

            Dim inputColumn1 As clsDPExperimentColumn = inputColumnList(inputIndex1)

            ' A single-input definition uses the column on its own, and only while the column is
            ' not yet marked as having base tasks.
            If processingDefinition.MinimumNumberOfInputs = 1 Then
                If Not inputColumn1.BaseTasksGenerated Then
                    If inputColumn1.IsAvailable Then
                        processingColumnList.Clear()
                        processingColumnList.Add(inputColumn1)
                        ' Neural definitions also receive every input whose raw priority is
                        ' Mandatory, added in list order after the first column. The reference
                        ' check keeps the first column from appearing twice when it is itself
                        ' mandatory.
                        If processingDefinition.IsNeuralProcessing Then
                            For Each inputColumn As clsDPExperimentColumn In inputColumnList
                                If inputColumn.RawInputPriority = clsDPProcessingDefinitionParameter.ProcessingPriorityEnum.Mandatory Then
                                    If (inputColumn Is inputColumn1) Then
                                        ' already added
                                    Else
                                        ' add new input
                                        processingColumnList.Add(inputColumn)
                                    End If
                                End If
                            Next
                        End If
                        If Not ExpandTasks_CheckDefaultTasksForDefAndAllDesired(processingDefinition, listItem, processingColumnList, desiredColumnList, clsDPTask.SpecialCaseTypeEnum.None, threadController, tasksAdded, connection, False) Then
                            returnValue = False
                            failMessageLocal = "ExpandTasks_CheckDefaultTaskForDefAndInputsAndAllDesired(1) failed."
                        End If
                    End If
                End If
            Else

                ' When input order does not matter, the second index starts after the first, so
                ' across the caller's loop over inputs each unordered pair is built once.
                ' Otherwise every other index is tried. Example with four inputs and inputIndex1 =
                ' 1: order irrelevant gives (1,2) and (1,3); order relevant gives (1,0), (1,2) and
                ' (1,3).
                Dim inputIndex2Start As Integer = 0
                If Not processingDefinition.InputOrderRelevant Then inputIndex2Start = inputIndex1 + 1

                For inputIndex2 As Integer = inputIndex2Start To inputColumnList.Count - 1
                    If inputIndex2 <> inputIndex1 Then
                        ' A timeout skips the remaining partners without failing, though the loop
                        ' still runs to its end.
                        If Not threadController.HasTimedOut Then
                            Dim inputColumn2 As clsDPExperimentColumn = inputColumnList(inputIndex2)
                            If inputColumn2.IsAvailable Then
                                ' Once the first column is marked generated, it is still combined
                                ' only with partners whose usage type is not plain Input, such as
                                ' preprocessing outputs.
                                If Not inputColumn1.BaseTasksGenerated OrElse inputColumn2.UsageType <> clsDPExperimentColumn.ColumnUsageTypeEnum.Input Then
                                    Dim defIsApplicableToInputColumn2 As Boolean
                                    ' The definition applies to the second column when that column
                                    ' uses the same list as the item, or has no list of its own
                                    ' while the item comes from the experiment's list. Otherwise
                                    ' the database is asked whether the column's list includes the
                                    ' definition's ID.
                                    If inputColumn2.ProcessingListID = listItem.ProcessingListID Then
                                        defIsApplicableToInputColumn2 = True
                                    Else
                                        If inputColumn2.ProcessingListID = 0 Then
                                            If listItem.ProcessingListID = m_ProcessingListID Then
                                                defIsApplicableToInputColumn2 = True
                                            End If
                                        End If
                                    End If
                                    If Not defIsApplicableToInputColumn2 Then
                                        defIsApplicableToInputColumn2 = modDPDatabase.Database_ProcessingListIncludesDefinitionID(inputColumn2.ProcessingListID, CInt(processingDefinition.ID), connection)
                                    End If

                                    If defIsApplicableToInputColumn2 Then

                                        If processingDefinition.MinimumNumberOfInputs = 2 Then
                                            ' A pair is skipped only when both columns already
                                            ' have their base tasks.
                                            If Not inputColumn1.BaseTasksGenerated OrElse Not inputColumn2.BaseTasksGenerated Then
                                                processingColumnList.Clear()
                                                processingColumnList.Add(inputColumn1)
                                                processingColumnList.Add(inputColumn2)
                                                If Not ExpandTasks_CheckDefaultTasksForDefAndAllDesired(processingDefinition, listItem, processingColumnList, desiredColumnList, clsDPTask.SpecialCaseTypeEnum.None, threadController, tasksAdded, connection, False) Then
                                                    returnValue = False
                                                    failMessageLocal = "ExpandTasks_CheckDefaultTaskForDefAndInputsAndAllDesired(2) failed."
                                                End If
                                            End If
                                        Else
                                            ' The third index follows the same rule as the second,
                                            ' starting after the second index when order does not
                                            ' matter and from zero otherwise. Both earlier indices
                                            ' are always excluded.
                                            Dim inputIndex3Start As Integer = 0
                                            If Not processingDefinition.InputOrderRelevant Then inputIndex3Start = inputIndex2 + 1

                                            For inputIndex3 As Integer = inputIndex3Start To inputColumnList.Count - 1
                                                If inputIndex3 <> inputIndex1 AndAlso inputIndex3 <> inputIndex2 Then
                                                    If Not threadController.HasTimedOut Then
                                                        Dim inputColumn3 As clsDPExperimentColumn = inputColumnList(inputIndex3)
                                                        If inputColumn3.IsAvailable Then
                                                            Dim defIsApplicableToInputColumn3 As Boolean
                                                            If inputColumn3.ProcessingListID = listItem.ProcessingListID Then
                                                                defIsApplicableToInputColumn3 = True
                                                            Else
                                                                If inputColumn3.ProcessingListID = 0 Then
                                                                    If listItem.ProcessingListID = m_ProcessingListID Then
                                                                        defIsApplicableToInputColumn3 = True
                                                                    End If
                                                                End If
                                                            End If
                                                            If Not defIsApplicableToInputColumn3 Then
                                                                defIsApplicableToInputColumn3 = modDPDatabase.Database_ProcessingListIncludesDefinitionID(inputColumn3.ProcessingListID, CInt(processingDefinition.ID), connection)
                                                            End If

                                                            If defIsApplicableToInputColumn3 Then

                                                                ' Any minimum other than 1, 2 or 3, including 0,
                                                                ' reaches the Else branch below. It gets there only
                                                                ' once an available, applicable third column is
                                                                ' found. With fewer than three suitable columns,
                                                                ' such a definition produces nothing and reports no
                                                                ' failure.
                                                                If processingDefinition.MinimumNumberOfInputs = 3 Then

                                                                    ' The triple is skipped only when all three columns
                                                                    ' are marked. The empty branches leave the skip flag
                                                                    ' False as soon as the second or third column is
                                                                    ' unmarked.
                                                                    Dim skipCalculationBecauseBaseTasksExist As Boolean = False
                                                                    If inputColumn1.BaseTasksGenerated Then
                                                                        If Not inputColumn2.BaseTasksGenerated Then
                                                                        ElseIf Not inputColumn3.BaseTasksGenerated Then
                                                                        Else
                                                                            skipCalculationBecauseBaseTasksExist = True
                                                                        End If
                                                                    End If

                                                                    If Not skipCalculationBecauseBaseTasksExist Then
                                                                        processingColumnList.Clear()
                                                                        processingColumnList.Add(inputColumn1)
                                                                        processingColumnList.Add(inputColumn2)
                                                                        processingColumnList.Add(inputColumn3)
                                                                        If Not ExpandTasks_CheckDefaultTasksForDefAndAllDesired(processingDefinition, listItem, processingColumnList, desiredColumnList, clsDPTask.SpecialCaseTypeEnum.None, threadController, tasksAdded, connection, False) Then
                                                                            returnValue = False
                                                                            failMessageLocal = "ExpandTasks_CheckDefaultTaskForDefAndInputsAndAllDesired(3) failed."
                                                                        End If
                                                                    End If

                                                                Else
                                                                    returnValue = False
                                                                    failMessageLocal = "Minimum inputs >3 not currently supported."
                                                                End If

                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Else
            returnValue = False
            failMessageLocal = "Processing definition not available."
        End If

        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failMessageLocal)

        Return returnValue

    End Function

    ''' <summary>
    ''' Builds one task whose inputs are the output columns of the best partial model for each
    ''' partial-model index and whose targets are all desired columns, storing it through
    ''' Storage_AddIfUniqueVariation. If any index has no best partial model, the method returns
    ''' True without building anything.
    ''' </summary>
    Private Function ExpandTasks_GeneratePartialModelCombinationTask(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True
        Dim failMessageLocal As String = ""

        Try
            Dim partialModelCount As Integer = NumberOfPartialModels(connection)

            Dim partialModelList As New List(Of clsDPModel)
            ' Indexes run from 1 to the number of partial models. Collection stops at the first
            ' index without a flagged best model, which leaves the list shorter than the count.
            For partialModelIndex As Integer = 1 To partialModelCount
                Dim partialModel As clsDPModel = modDPDatabase.Database_ModelWithBestPartialModelFlagForExperiment(Me.m_ID, partialModelIndex)
                If partialModel Is Nothing Then
                    Exit For
                Else
                    partialModelList.Add(partialModel)
                    partialModel.ReleaseResources()
                End If
            Next
            ' With zero partial models both counts are zero, so a task is built with an empty
            ' input list, and task.IsValid decides whether it is stored.
            If partialModelList.Count = partialModelCount Then

                Dim partialModelInputColumnList As New List(Of clsDPExperimentColumn)
                For Each model As clsDPModel In partialModelList
                    ' Looks up the experiment column produced by the model's source task and
                    ' subtask, with 1 as the third argument. A missing column fails the method,
                    ' but the loop still checks the remaining models.
                    Dim partialModelInputColumn As clsDPExperimentColumn = modDPDatabase.Database_ExperimentColumnForSourceTaskID(model.TaskID, model.SubtaskNumber, 1, connection)
                    If Not partialModelInputColumn Is Nothing Then
                        partialModelInputColumnList.Add(partialModelInputColumn)
                    Else
                        returnValue = False
                        failMessageLocal = "Could not locate model output."
                    End If
                Next

                ' After a failed lookup the count falls short, and the Else branch keeps the
                ' earlier "Could not locate model output." message because returnValue is already
                ' False.
                If partialModelInputColumnList.Count = partialModelCount Then

                    Dim processingDefinition As clsDPProcessingDefinition = modDPDatabase.Database_ProcessingDefinitionForInternalID(clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal_Support, 2, connection)
                    If returnValue AndAlso (processingDefinition Is Nothing) Then
                        returnValue = False
                        failMessageLocal = "Could not get partial model combiner definition."
                    End If

                    Dim experimentDesiredColumnList As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired, 0, 0, 0, connection, False, False)

                    If returnValue Then
                        Dim task As New clsDPTask(Me, Me.m_ProjectID, processingDefinition, Nothing, partialModelInputColumnList, experimentDesiredColumnList, Nothing, 0, clsDPTask.SpecialCaseTypeEnum.None, True, connection)
                        If task.IsValid Then
                            If Not task.Storage_AddIfUniqueVariation(0, connection, 0, False, 0) Then
                                returnValue = False
                                failMessageLocal = "AddIfUniqueVariation failed."
                            End If
                        Else
                            returnValue = False
                            failMessageLocal = "Generated partial model combination task is not valid."
                        End If
                        ' Resources are released whether or not the task was valid or stored.
                        task.ReleaseResources()
                    End If

                Else

                    If returnValue Then
                        returnValue = False
                        failMessageLocal = "Inputs not produced for all models."
                    End If

                End If
            End If

        Catch ex As Exception
            returnValue = False
            failMessageLocal = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
        End Try

        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failMessageLocal)

        Return returnValue

    End Function

    ''' <summary>
    ''' Generates base-model tasks that take every plain Input column at once, drawn from neural
    ''' list items only. Items are filtered as if no preprocessing and limited neural settings were
    ''' selected. If any column's processing list needs an update, havePendingListUpdate is set and
    ''' the method returns True without generating anything.
    ''' </summary>
    Private Function ExpandTasks_GenerateBaseModel(ByRef havePendingListUpdate As Boolean, ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True
        Dim failMessageLocal As String = ""

        havePendingListUpdate = False

        Dim inputColumnList As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Input, 0, 0, 0, connection, False, False)
        Dim desiredColumnList As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Desired, 0, 0, 0, connection, False, False)
        If (inputColumnList Is Nothing) OrElse (desiredColumnList Is Nothing) Then
            returnValue = False
            failMessageLocal = "Could not load experiment columns."
        ElseIf (inputColumnList.Count = 0) OrElse (desiredColumnList.Count = 0) Then
            returnValue = False
            failMessageLocal = "No cleaned experiment columns are defined."
            failMessageLocal &= " Experiment state: " & ExperimentStateEnumString(m_State)
            If Storage_LoadProject(False, connection) Then
                failMessageLocal &= " Project state: " & clsDPProject.ProjectStateEnumString(m_Project.State)
            End If
            IncrementFailCount(connection)
        Else

            ' Collects each distinct nonzero list ID, starting with the experiment's own. Only
            ' column lists not yet collected are checked for a pending update, so the experiment's
            ' own list is never checked here. The first list needing an update ends the scan.
            Dim listIDList As New List(Of Integer)
            If Me.m_ProcessingListID <> 0 Then
                listIDList.Add(Me.m_ProcessingListID)
            End If
            For Each column As clsDPExperimentColumn In inputColumnList
                If column.ProcessingListID <> 0 AndAlso Not listIDList.Contains(column.ProcessingListID) Then
                    If modDPDatabase.Database_ProcessingListRequiresUpdate(column.ProcessingListID, connection) Then
                        havePendingListUpdate = True
                        Exit For
                    End If
                    listIDList.Add(column.ProcessingListID)
                End If
            Next
            If Not havePendingListUpdate Then

                ' Each list is queried separately. After a failure, the Do While condition ends
                ' each later list's loop at once, though each query is still opened and closed.
                For Each listID As Integer In listIDList
                    Dim listItemQuery As String = clsDPProcessingListItem.QueryStringForListID_NeuralOnly(listID)
                    If listItemQuery <> "" Then
                        Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(listItemQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                        If Not (dataSet Is Nothing) Then
                            Try
                                Do While (Not dataSet.EOF AndAlso (returnValue AndAlso Me.CanExpand(False, connection)))
                                    Dim listItem As New clsDPProcessingListItem(dataSet)
                                    If Not (listItem.ProcessingDefinition(connection) Is Nothing) Then
                                        ' The filter pairs the fixed levels NoPreprocessing and
                                        ' LimitedSettings with the experiment's own temporal level
                                        ' and condition information.
                                        If listItem.IncludedInFilters(clsDPExperiment.PreprocessingLevelEnum.NoPreprocessing, clsDPExperiment.NeuralProcessingLevelEnum.LimitedSettings, Me.m_TemporalProcessingLevel, Me.ConditionInformation(True, connection), connection) Then
                                            Dim processingDefinition As clsDPProcessingDefinition = listItem.ProcessingDefinition(connection)
                                            ' All input columns go in as a single combination with
                                            ' the ForceTryInputs special case and True as the
                                            ' final argument, unlike the per-combination calls
                                            ' used for base tasks. This loop does not check the
                                            ' thread controller's timeout itself.
                                            If Not ExpandTasks_CheckDefaultTasksForDefAndAllDesired(processingDefinition, listItem, inputColumnList, desiredColumnList, clsDPTask.SpecialCaseTypeEnum.ForceTryInputs, threadController, tasksAdded, connection, True) Then
                                                returnValue = False
                                                failMessageLocal = "ExpandTasks_CheckDefaultTaskForDefAndInputsAndAllDesired(all) failed."
                                            End If
                                        End If
                                    End If
                                    dataSet.MoveNext()
                                Loop
                            Catch ex As Exception
                                returnValue = False
                                failMessageLocal = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
                            Finally
                                dataSet.Close()
                                dataSet = Nothing
                            End Try
                        Else
                            returnValue = False
                            failMessageLocal = "Could not access processing: " & g_DBAccess.GetLastError
                        End If
                    Else
                        returnValue = False
                        failMessageLocal = "Could not create listItemQuery."
                    End If
                Next

            End If
        End If

        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failMessageLocal)


        Return returnValue

    End Function

    ''' <summary>
    ''' Generates initial projection tasks over all plain Input columns, using only list items that
    ''' are input projections. It collects and checks processing lists the same way
    ''' ExpandTasks_GenerateBaseModel does, returning True with havePendingListUpdate set when any
    ''' column's list needs an update. Unlike that method, it needs no desired columns and filters
    ''' items by the experiment's own preprocessing, neural and temporal levels.
    ''' </summary>
    Private Function ExpandTasks_GenerateInitialProjections(ByRef havePendingListUpdate As Boolean, ByVal threadController As clsDPThreadController, Optional ByRef tasksAdded As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True
        Dim failMessageLocal As String = ""

        havePendingListUpdate = False

        Dim inputColumnList As List(Of clsDPExperimentColumn) = Columns(clsDPExperimentColumn.ColumnUsageTypeEnum.Input, 0, 0, 0, connection, False, False)
        If (inputColumnList Is Nothing) Then
            returnValue = False
            failMessageLocal = "Could not load experiment columns."
        ElseIf (inputColumnList.Count = 0) Then
            returnValue = False
            failMessageLocal = "No cleaned experiment columns are defined."
            failMessageLocal &= " Experiment state: " & ExperimentStateEnumString(m_State)
            If Storage_LoadProject(False, connection) Then
                failMessageLocal &= " Project state: " & clsDPProject.ProjectStateEnumString(m_Project.State)
            End If
            IncrementFailCount(connection)
        Else

            Dim listIDList As New List(Of Integer)
            If Me.m_ProcessingListID <> 0 Then
                listIDList.Add(Me.m_ProcessingListID)
            End If
            For Each column As clsDPExperimentColumn In inputColumnList
                If column.ProcessingListID <> 0 AndAlso Not listIDList.Contains(column.ProcessingListID) Then
                    If modDPDatabase.Database_ProcessingListRequiresUpdate(column.ProcessingListID, connection) Then
                        havePendingListUpdate = True
                        Exit For
                    End If
                    listIDList.Add(column.ProcessingListID)
                End If
            Next
            If Not havePendingListUpdate Then

                For Each listID As Integer In listIDList
                    Dim listItemQuery As String = clsDPProcessingListItem.QueryStringForListID_InputProjectionsOnly(listID)
                    If listItemQuery <> "" Then
                        Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(listItemQuery, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                        If Not (dataSet Is Nothing) Then
                            Try
                                Do While (Not dataSet.EOF AndAlso (returnValue AndAlso Me.CanExpand(False, connection)))
                                    Dim listItem As New clsDPProcessingListItem(dataSet)
                                    If Not (listItem.ProcessingDefinition(connection) Is Nothing) Then
                                        If listItem.IncludedInFilters(Me.m_PreprocessingLevel, Me.m_NeuralProcessingLevel, Me.m_TemporalProcessingLevel, Me.ConditionInformation(True, connection), connection) Then
                                            Dim processingDefinition As clsDPProcessingDefinition = listItem.ProcessingDefinition(connection)
                                            ' The single-definition check is called with Nothing
                                            ' for desired columns and no thread controller,
                                            ' matching the absence of desired columns in this
                                            ' method.
                                            If Not ExpandTasks_CheckDefaultTaskForDef(processingDefinition, listItem, inputColumnList, Nothing, 0, clsDPTask.SpecialCaseTypeEnum.None, tasksAdded, connection, False) Then
                                                returnValue = False
                                                failMessageLocal = "ExpandTasks_CheckDefaultTaskForDef(all) failed."
                                            End If
                                        End If
                                    End If
                                    dataSet.MoveNext()
                                Loop
                            Catch ex As Exception
                                returnValue = False
                                failMessageLocal = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
                            Finally
                                dataSet.Close()
                                dataSet = Nothing
                            End Try
                        Else
                            returnValue = False
                            failMessageLocal = "Could not access processing: " & g_DBAccess.GetLastError
                        End If
                    Else
                        returnValue = False
                        failMessageLocal = "Could not create listItemQuery."
                    End If
                Next

            End If
        End If

        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod, failMessageLocal)

        Return returnValue

    End Function

#End Region

#Region "Task Evaluation"

    ''' <summary>
    ''' Refreshes the best overall model flags first. The best partial model flags are refreshed
    ''' only after that succeeds and only when CanUsePartialModels allows it. This method adds no
    ''' message of its own and only combines the results.
    ''' </summary>
    Private Function ExpandTasks_UpdateBestModelFlags(ByVal threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True

        If Not Me.ExpandTasks_UpdateBestOverallModelFlags(connection) Then
            returnValue = False
        Else
            If Me.CanUsePartialModels(connection) Then
                If Not ExpandTasks_UpdateBestPartialModelFlags(threadController, connection) Then returnValue = False
            End If
        End If

        Return returnValue

    End Function

    ''' <summary>
    ''' Runs the best-overall update and then the best-underused-input update; the second is skipped
    ''' when the first fails.
    ''' </summary>
    Public Function ExpandTasks_UpdateBestOverallModelFlags(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True

        If Not Me.ExpandTasks_UpdateBestOverallModelFlags_BestOverall(connection) Then
            returnValue = False
        ElseIf Not Me.ExpandTasks_UpdateBestOverallModelFlags_BestUnderusedInput(connection) Then
            returnValue = False
        End If

        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod)

        Return returnValue

    End Function

    ''' <summary>
    ''' Moves the flag that marks the best task for the best model's source task onto the task with
    ''' the highest raw importance among those from the experiment's best model task. Returns True
    ''' without changes when there is no best model task ID above zero, no matching task, or the
    ''' chosen task already carries the flag.
    ''' </summary>
    Public Function ExpandTasks_UpdateBestOverallModelFlags_BestOverall(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim returnValue As Boolean = True

        Dim bestTaskID As Integer = Me.BestModelTaskID(connection)
        If bestTaskID > 0 Then
            Dim bestModelTask As clsDPTask = modDPDatabase.Database_TaskWithHighestRawImportanceFromSourceTaskID(bestTaskID, connection)
            If Not (bestModelTask Is Nothing) Then
                ' The flag is moved only when the chosen task lacks it, so the clearing pass over
                ' other tasks runs only then.
                If Not bestModelTask.IsBestTaskForBestModelSourceTask Then
                    ' Every task returned for the experiment's best overall model other than the
                    ' chosen one has its flag cleared.
                    Dim bestModelQueryString As String = clsDPTask.QueryStringForBestTaskFromBestOverallModelForExperiment(Me.m_ID)
                    If bestModelQueryString <> "" Then
                        Dim dataSet As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(bestModelQueryString, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                        If Not (dataSet Is Nothing) Then
                            Try
                                Do While Not dataSet.EOF
                                    Dim task As New clsDPTask(dataSet)
                                    If (task.ID <> bestModelTask.ID) Then
                                        If Not task.SetIsBestTaskForBestModelSourceTask(False, connection) Then
                                            returnValue = False
                                        End If
                                    End If
                                    ' Each task loaded from the data set is released before moving
                                    ' on, and the data set is closed in Finally on every path.
                                    task.ReleaseResources()
                                    dataSet.MoveNext()
                                Loop
                            Catch ex As Exception
                                returnValue = False
                            Finally
                                dataSet.Close()
                                dataSet = Nothing
                            End Try
                        Else
                            returnValue = False
                        End If
                    Else
                        returnValue = False
                    End If
                    ' The chosen task is set after the clearing pass, and even when the query or
                    ' some clears failed; any of those failures still makes the method return
                    ' False.
                    If Not bestModelTask.SetIsBestTaskForBestModelSourceTask(True, connection) Then
                        returnValue = False
                    End If
                End If
                bestModelTask.ReleaseResources()
            End If

        End If

        ' No message text is passed, because the failures in this method set returnValue without
        ' one.
        GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod)

        Return returnValue

    End Function

#End Region

End Class
