' Database helpers for index upkeep, object-name cleanup, improvement-chain state, model and
' neural-contribution loading, and computer and task counts, all built around the global
' g_DBAccess object. Most loaders ask a model class for a query string and open a read-only,
' unlocked data set wrapper. They build an object from the first row and close the wrapper in a
' Finally block. Failures go to General_GenerateFailMessage. Each routine takes an optional
' connection wrapper and passes it to every query and nested call, so a caller can run a whole
' sequence on one connection. Index maintenance runs through every stored class in a fixed order
' and shares one success flag and error message.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Module modDPDatabase

#Region "Index Maintenance"
    ''' <summary>
    ''' Create lowest level objects first
    ''' Slowly work way up to complex levels
    ''' Composite indices will automatically be included.
    ''' </summary>
    ''' <param name="forceUpdate">Setting to true will force a run-through even if the maintain indices flag is not set.</param>
    Public Function Database_MaintainIndices(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                             Optional ByVal threadController As clsDPThreadController = Nothing, _
                                             Optional ByRef promptStatus As frmDPPromptStatus = Nothing, _
                                             Optional ByVal forceUpdate As Boolean = False) As Boolean

        ' This flag and errorMessage are passed ByRef into every
        ' Database_MaintainIndices_Successive call, so they build up across the whole sequence.
        ' Once one table fails or is cancelled, every later call does nothing. For example, if
        ' clsDPComputer fails, clsDPMessage and everything after it are skipped, and errorMessage
        ' keeps only the computer table's text.
        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim obj As clsDPObject

        ' The progress dialog is optional. When it is given, it is reset and given a maximum of
        ' 40. It then advances one step for each table whose indices were maintained successfully.
        If promptStatus IsNot Nothing Then
            promptStatus.ResetStatus()
            promptStatus.SetStatusMaximum(40)
            ' Cancellation is only checked in IncrementStatus, which runs after a table's
            ' maintenance returns. A cancel pressed during a long index build therefore takes
            ' effect only once that table finishes.
            promptStatus.Description = "Maintaining database indices..." + vbCrLf + vbCrLf + "(Cancel requests may be delayed for complex indices.)"
        End If

        ' System

        obj = New clsDPDatabaseSemaphore
        ' Each call makes a new, empty instance only to reach that class's
        ' Storage_MaintainIndices. The fourth argument is left out, so the helper's default
        ' applies. The calls run strictly in the order written, and the progress bar advances in
        ' that same order.
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPComputer
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPMessage
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        ' Library

        obj = New clsDPProcessingDefinition
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProcessingDefinitionParameter
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProcessingDefinitionParameterEnumValue
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPProcessingList()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProcessingListItem
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProcessingListItemParameter
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPProcessingTreeNode
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPDataAllocation()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPExternalDataSource
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        ' Library/Production
        obj = New clsDPProject()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProjectDataTable
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProjectColumn
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProjectColumnDistribution
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        ' Experiment
        obj = New clsDPExperiment()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPExperimentColumn()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPExperimentColumnStatistics()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPExperimentColumnStatisticsCovariance()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPExperimentColumnStatisticsDistribution()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPExperimentColumnStatisticsPercentile()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPExperimentColumnStatisticsSample()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPInputColumn()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPTask()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPTaskColumn()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPTaskParameter()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPTaskWeights()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPWorkUnit()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPModel()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPModelInput()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPModelStatistics()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPModelStatisticsConfusion()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPModelWeights()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPNeuralOutputContribution()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPNeuralModelContribution()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPNeuralPotential()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        obj = New clsDPProductionDefinition()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProductionColumn()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProductionColumnInput()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProductionColumnParameter()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProductionColumnWeights()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)
        obj = New clsDPProductionOutput()
        Database_MaintainIndices_Successive(obj, success, errorMessage, , connection, promptStatus, forceUpdate)

        ' Clears the progress value and the description so the dialog does not keep showing
        ' index-maintenance text after the sequence ends.
        If promptStatus IsNot Nothing Then
            promptStatus.ResetStatus()
            promptStatus.Description = ""
        End If

        ' Called whether or not the sequence succeeded. It gets the flag, this method's identity
        ' and any message collected from the first table that failed or was cancelled.
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        Return success

    End Function

    ''' <summary>
    ''' Handles one table in the maintenance sequence. It runs only while success is still True. It
    ''' calls the object's Storage_MaintainIndices, passing errorMessage ByRef so the object can
    ''' fill it in. On failure, it adds the class's friendly name to the front of that message. On
    ''' success with a dialog present, it treats a False from IncrementStatus as a cancel, sets
    ''' success False, and so stops every later call.
    ''' </summary>
    Private Sub Database_MaintainIndices_Successive( _
      ByRef checkObject As clsDPObject, ByRef success As Boolean, ByRef errorMessage As String, _
      Optional autoNumberIDField As Boolean = True, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
      Optional ByRef promptStatus As frmDPPromptStatus = Nothing, _
      Optional ByVal forceUpdate As Boolean = False)

        If success Then

            ' forceUpdate is passed straight through. Per the caller's documented parameter, it
            ' makes the run happen even when the maintain-indices flag is not set.
            success = checkObject.Storage_MaintainIndices(errorMessage, True, connection, forceUpdate)
            If Not success Then
                ' The object's own error text is kept after the prefix. For example, a Computer
                ' object that reports "timeout" produces "<friendly name> table index could not be
                ' validated: timeout".
                errorMessage = checkObject.Object_ClassFriendlyName + " table index could not be validated: " + errorMessage
            Else
                If Not promptStatus Is Nothing Then
                    ' The dialog is only advanced after a successful table, so a failed table
                    ' never moves the progress bar.
                    If Not promptStatus.IncrementStatus() Then
                        success = False
                        errorMessage = checkObject.Object_ClassFriendlyName + " table index verification cancelled, may have timed out."
                    End If
                End If
            End If
        End If

    End Sub
#End Region

#Region "Database Object Names"
    ''' <summary>
    ''' Turns spaces, hyphens and '#' into underscores and removes parentheses. Every other
    ''' character passes through unchanged. Example: "Net Sales (2-yr) #1" becomes
    ''' "Net_Sales_(2-yr)_#1", then "Net_Sales_(2_yr)_#1", then "Net_Sales_2_yr_#1", and finally
    ''' "Net_Sales_2_yr__1". Two names that differ only in these characters can end up identical.
    ''' </summary>
    Public Function Database_MakeSafeObjectName(ByVal name As String) As String

        Dim returnName As String = name

        returnName = Replace(returnName, " ", "_")
        returnName = Replace(returnName, "-", "_")
        returnName = Replace(returnName, "(", "")
        returnName = Replace(returnName, ")", "")
        returnName = Replace(returnName, "#", "_")

        Database_MakeSafeObjectName = returnName

    End Function

#End Region

#Region "Iteration Mode Analysis"
    ''' <summary>
    ''' Loads the experiment columns selected by the best-improvement-chain query for the two given
    ''' column IDs. Every returned column whose state is BestVariation is demoted to
    ''' AlternateVariation, and other states are left alone. The result starts True and stays True
    ''' when no rows match. It becomes False if the query string is empty, the database object is
    ''' missing, the wrapper cannot be opened, an exception occurs, or any single demotion fails.
    ''' </summary>
    Public Function Database_MarkToPropagatePreviousBestImprovementChainState( _
      ByVal improvementColumnID As Integer, _
      ByVal newBestColumnID As Integer, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Database_MarkToPropagatePreviousBestImprovementChainState = True

        Dim sql As String = clsDPExperimentColumn.QueryStringForBestImprovementChainState(improvementColumnID, newBestColumnID)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not dataWrapper Is Nothing Then
                Try
                    ' A failed demotion does not stop the loop. Every remaining row is still
                    ' tried, and the False result only records that at least one update failed.
                    Do While Not dataWrapper.EOF
                        ' Each loop pass builds a column object from the wrapper's current row
                        ' before the wrapper is advanced.
                        Dim experimentColumn As New clsDPExperimentColumn(dataWrapper)
                        If experimentColumn.ImprovementChainState = clsDPExperimentColumn.ImprovementChainStateEnum.BestVariation Then
                            If Not experimentColumn.SetImprovementChainState( _
                              clsDPExperimentColumn.ImprovementChainStateEnum.AlternateVariation, _
                              connection) Then
                                Database_MarkToPropagatePreviousBestImprovementChainState = False
                            End If
                        End If
                        dataWrapper.MoveNext()
                    Loop
                Catch ex As Exception
                    Database_MarkToPropagatePreviousBestImprovementChainState = False
                Finally
                    ' Runs on every path, including exceptions, so the data set is always closed.
                    ' The loop cannot be resumed afterwards.
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            Else
                Database_MarkToPropagatePreviousBestImprovementChainState = False
            End If
        Else
            Database_MarkToPropagatePreviousBestImprovementChainState = False
        End If

    End Function

#End Region

#Region "Model Display"

    Public Function Database_ModelForModelID(ByVal modelID As Integer, _
     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      clsDPModel

        ' Returns a model built from the first row of the ID query, or Nothing. An empty result is
        ' not a failure: success stays True and no message is produced. An exception, a wrapper
        ' that cannot be opened, or a missing database object sets success False and records a
        ' message for General_GenerateFailMessage. Any further rows are ignored.
        Database_ModelForModelID = Nothing

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Dim sql As String = clsDPModel.QueryStringForID(modelID)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not dataWrapper Is Nothing Then
                Try
                    If Not dataWrapper.EOF Then
                        Database_ModelForModelID = New clsDPModel(dataWrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            Else
                success = False
                ' If the wrapper could not be opened, the reason comes from the access layer's
                ' last error, with the action text attached.
                errorMessage = g_DBAccess.GetLastError("Load model.")
            End If
            ' Makes sure the result is Nothing whenever success is False, so callers only need a
            ' Nothing check.
            If Not success Then
                Database_ModelForModelID = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    End Function

    Public Function Database_ModelForTaskID(ByVal taskID As Integer, _
                                            Optional ByVal subtaskNumber As Integer = 0, _
                                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      clsDPModel

        ' Follows the same pattern as Database_ModelForModelID but selects by task ID and subtask
        ' number, with the subtask defaulting to 0. If several models match, only the first row
        ' returned by the query is used.
        Database_ModelForTaskID = Nothing

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Dim sql As String = clsDPModel.QueryStringForTaskIDAndSubtaskNumber(taskID, subtaskNumber)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not dataWrapper Is Nothing Then
                Try
                    If Not dataWrapper.EOF Then
                        Database_ModelForTaskID = New clsDPModel(dataWrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load model.")
            End If
            If Not success Then
                Database_ModelForTaskID = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    End Function

    Public Function Database_ModelIDForProjectWeightsOfTaskID(ByVal taskID As Integer, _
                                                              Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        ' Finds the model whose weights apply to a task. If the task's project uses the LeaveNOut
        ' allocation and the task has an experiment ID above 0, it uses the model of the task
        ' returned by Database_ProjectTaskWithSourceTaskID. Otherwise it uses the task's own
        ' model. Any lookup that fails or returns 0 or Nothing leaves the result at 0. Example: a
        ' LeaveNOut project where task 57 maps to task 12 returns the ID of task 12's subtask-0
        ' model.
        Database_ModelIDForProjectWeightsOfTaskID = 0

        Dim projectID As Integer = Database_ProjectIDForTask(taskID, connection)
        If projectID > 0 Then
            Dim project As clsDPProject = Database_ProjectForID(projectID, connection)
            If Not project Is Nothing Then
                ' The experiment ID is only checked to be above 0 and is not used further. It
                ' works as a guard before the source-task lookup.
                If project.DataAllocation.AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
                    Dim experimentID As Integer = Database_ExperimentIDForTask(taskID, connection)
                    If experimentID > 0 Then
                        Dim sourceTask As clsDPTask = Database_ProjectTaskWithSourceTaskID(taskID, connection)
                        If Not sourceTask Is Nothing Then
                            ' The subtask argument is omitted, so subtask 0 is used. The source
                            ' task's resources are released once its ID has been read.
                            Database_ModelIDForProjectWeightsOfTaskID = Database_ModelIDForTaskID(CInt(sourceTask.ID), , connection)
                            sourceTask.ReleaseResources()
                        End If
                    End If
                Else
                    Database_ModelIDForProjectWeightsOfTaskID = Database_ModelIDForTaskID(taskID, , connection)
                End If
            End If
        End If

    End Function

    Public Function Database_ModelIDForTaskID(ByVal taskID As Integer, _
                                              Optional ByVal subtaskNumber As Integer = 0, _
                                              Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        ' Returns 0 when no model exists for the task and subtask, or when loading it fails. 0 is
        ' the only signal, so a caller cannot tell those two cases apart.
        Database_ModelIDForTaskID = 0

        Dim model As clsDPModel = Database_ModelForTaskID(taskID, subtaskNumber, connection)
        If Not model Is Nothing Then
            Database_ModelIDForTaskID = CInt(model.ID)
        End If

    End Function

    Public Function Database_ModelNameForModelID(ByVal modelID As Integer, _
     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      String

        ' Returns an empty string when the model cannot be loaded. Otherwise it returns the
        ' display name and releases the model's resources right after reading it.
        Database_ModelNameForModelID = ""

        Dim model As clsDPModel = Database_ModelForModelID(modelID, connection)
        If Not model Is Nothing Then
            Database_ModelNameForModelID = model.DisplayName
            model.ReleaseResources()
        End If

    End Function

    ''' <param name="createIfNotFound">Pass False for read-only access; pass True if modifying.</param>
    Public Function Database_ModelWeightsForModelID(ByVal modelID As Integer, _
                                                    Optional ByVal createIfNotFound As Boolean = False, _
                                                    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
                                                    clsDPModelWeights

        ' Loads the first weights row for a model. If the query runs and returns no rows, and
        ' createIfNotFound is True with modelID above 0, it instead builds a new weights object
        ' for that model with an empty second argument. A wrapper that cannot be opened or an
        ' exception never leads to creation, because recordNotFound is only set after a successful
        ' empty read.
        Database_ModelWeightsForModelID = Nothing

        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim recordNotFound As Boolean = False

        Dim sql As String = clsDPModelWeights.QueryStringForModelID(modelID)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not dataWrapper Is Nothing Then
                Try
                    If Not dataWrapper.EOF Then
                        Database_ModelWeightsForModelID = New clsDPModelWeights(dataWrapper)
                    Else
                        recordNotFound = True
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            Else
                success = False
                errorMessage = g_DBAccess.GetLastError("Load model weights.")
            End If
            ' The modelID > 0 test stops a new weights object from being built for an ID of 0 or a
            ' negative ID even when creation was requested. In that case the result stays Nothing
            ' with success still True.
            If recordNotFound Then
                If createIfNotFound AndAlso modelID > 0 Then
                    Database_ModelWeightsForModelID = New clsDPModelWeights( _
                      modelID, _
                      "", _
                      connection)
                End If
            End If
            ' Checked after the creation branch, so any failure clears whatever object was built.
            If Not success Then
                Database_ModelWeightsForModelID = Nothing
            End If
        Else
            success = False
            errorMessage = "Database not available."
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    End Function

    Public Function Database_ModelWithBestPartialModelFlagForExperiment( _
      ByVal experimentID As Integer, _
      ByVal partialModelIndex As Integer, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      clsDPModel

        ' Returns the model picked by the best-partial-model-flag query for this experiment and
        ' partial model index, or Nothing. Failures here are silent: no message text is built and
        ' General_GenerateFailMessage is never called. A wrapper that cannot be opened leaves
        ' success True and simply returns Nothing.
        Database_ModelWithBestPartialModelFlagForExperiment = Nothing

        Dim success As Boolean = True

        Dim sql As String = clsDPModel.QueryStringForBestPartialModelFlagForExperiment( _
          experimentID, partialModelIndex)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not dataWrapper Is Nothing Then
                Try
                    If Not dataWrapper.EOF Then
                        Database_ModelWithBestPartialModelFlagForExperiment = New clsDPModel(dataWrapper)
                    End If
                Catch ex As Exception
                    success = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            End If
        Else
            success = False
        End If

        If Not success Then
            Database_ModelWithBestPartialModelFlagForExperiment = Nothing
        End If

    End Function

    Public Function Database_ModelWithBestPartialModelScoreForExperiment( _
      ByVal experimentID As Integer, _
      ByVal partialModelIndex As Integer, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      clsDPModel

        ' Matches Database_ModelWithBestPartialModelFlagForExperiment in flow and silent failure
        ' handling. It differs only in using the best-partial-model-score query to choose the row.
        Database_ModelWithBestPartialModelScoreForExperiment = Nothing

        Dim success As Boolean = True

        Dim sql As String = clsDPModel.QueryStringForBestPartialModelScoreForExperiment( _
          experimentID, partialModelIndex)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
            If Not dataWrapper Is Nothing Then
                Try
                    If Not dataWrapper.EOF Then
                        Database_ModelWithBestPartialModelScoreForExperiment = New clsDPModel(dataWrapper)
                    End If
                Catch ex As Exception
                    success = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            End If
        Else
            success = False
        End If

        If Not success Then
            Database_ModelWithBestPartialModelScoreForExperiment = Nothing
        End If

    End Function
#End Region

#Region "Neural Potentials"

    Public Function Database_NeedToCalculateNeuralPotentials( _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      Boolean

        ' Returns True only when the query finds rows and the "CalculatePotentials" semaphore is
        ' not held by another thread or computer. Per the comments below, those rows are bound
        ' output columns without values. If that semaphore is held elsewhere, the result is False
        ' even though values are missing.
        Database_NeedToCalculateNeuralPotentials = False

        Dim success As Boolean = True

        Dim sql As String = clsDPExperimentColumn.QueryStringForRequiringNeuralPotential()

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            If g_DBAccess.QueryHasData(sql, connection, False, True, Nothing) Then
                ' There are bound output columns that do not have values.
                ' If no other thread has the semaphore, there may be an error condition
                If Not g_DBAccess.IsSemaphoreHeldOnAnotherThreadOrComputer("CalculatePotentials", connection) Then
                    Database_NeedToCalculateNeuralPotentials = True
                End If
            Else
                ' All bound output columns have values.
            End If
        Else
            ' An empty query string or a missing database object counts as a failure. The result
            ' stays False and the fail report is sent with no message text.
            success = False
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), "", "")

    End Function

    Public Function Database_NeuralModelContributionCountForInputID( _
      ByVal inputID As Integer, _
      Optional ByVal modelPartialIndex As Integer = -1, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        ' Counts neural model contributions for an input, filtered by partial model index, which
        ' defaults to -1. How -1 filters is decided by the query builder. The count is 0 when the
        ' query string is empty or the database object is missing. CInt raises OverflowException
        ' if the count falls outside the Integer range.
        Database_NeuralModelContributionCountForInputID = 0

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Dim sql As String = clsDPNeuralModelContribution.QueryStringForCountOfInputIDAndPartialModelIndex(inputID, modelPartialIndex)

        If sql <> "" Then

            If Not g_DBAccess Is Nothing Then
                Database_NeuralModelContributionCountForInputID = CInt(g_DBAccess.CountForSelectQuery(sql, connection))
            End If
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    End Function

    Public Function Database_NeuralModelContributionForInputModelPair( _
      ByVal inputID As Integer, _
      ByVal modelID As Integer, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      clsDPNeuralModelContribution

        ' Loads the model contribution for one input and model pair from the first matching row.
        ' An empty result gives Nothing without counting as a failure. An exception or a wrapper
        ' that cannot be opened records a message and forces the result to Nothing.
        Database_NeuralModelContributionForInputModelPair = Nothing

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Dim sql As String = clsDPNeuralModelContribution.QueryStringForInputIDAndModelID(inputID, modelID)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If Not dataWrapper Is Nothing Then
                Try
                    If Not dataWrapper.EOF Then
                        Database_NeuralModelContributionForInputModelPair = New clsDPNeuralModelContribution(dataWrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            Else
                errorMessage = g_DBAccess.GetLastError("Load output contribution.")
                success = False
            End If
            If Not success Then
                Database_NeuralModelContributionForInputModelPair = Nothing
            End If
        Else
            success = False
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    End Function

    Public Function Database_NeuralOutputContributionForInputOutputPair( _
      ByVal inputID As Integer, _
      ByVal outputID As Integer, _
      Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As _
      clsDPNeuralOutputContribution

        ' Same loading pattern as the model-contribution lookup, using the output-contribution
        ' query for the input and output IDs with False as its third argument. An empty result is
        ' Nothing and is not reported as a failure.
        Database_NeuralOutputContributionForInputOutputPair = Nothing

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Dim sql As String = clsDPNeuralOutputContribution.QueryStringForInputID(inputID, outputID, False)

        If sql <> "" AndAlso Not g_DBAccess Is Nothing Then

            Dim dataWrapper As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper( _
              sql, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)

            If Not dataWrapper Is Nothing Then
                Try
                    If Not dataWrapper.EOF Then
                        Database_NeuralOutputContributionForInputOutputPair = New clsDPNeuralOutputContribution(dataWrapper)
                    End If
                Catch ex As Exception
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
                    success = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            Else
                errorMessage = g_DBAccess.GetLastError("Load output contribution.")
                success = False
            End If
            If Not success Then
                Database_NeuralOutputContributionForInputOutputPair = Nothing
            End If
        Else
            success = False
        End If

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

    End Function


#End Region

#Region "Computers"
    Public Function Database_NumberOfActiveProcessingComputers(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        ' Counts active computers

        Dim sql As String
        ' -1 is the sentinel for "could not count", which keeps it apart from a real count of zero
        ' active computers.
        Dim numberOfComputers As Integer = -1

        If g_DBAccess Is Nothing Then Return numberOfComputers
        ' The current time comes from g_DBAccess.GetDatabaseTime on the same connection, not from
        ' the local clock. The query builder receives it to decide which computers count as
        ' active.
        sql = clsDPComputer.QueryStringForActiveProcessingComputers(g_DBAccess.GetDatabaseTime(connection, False), False)

        If sql <> "" Then

            If Not g_DBAccess Is Nothing Then
                numberOfComputers = CInt(g_DBAccess.CountForSelectQuery(sql, connection))
            End If
        End If

        Return numberOfComputers

    End Function

    Public Function Database_NumberOfComputers(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        ' Counts all computers

        Dim sql As String
        ' Returns -1 when the query string is empty or the database object is missing. Otherwise
        ' it returns the row count of the all-computers query, converted with CInt.
        Dim numberOfComputers As Integer = -1

        sql = clsDPComputer.QueryStringForAllComputers()

        If sql <> "" Then

            If Not g_DBAccess Is Nothing Then
                numberOfComputers = CInt(g_DBAccess.CountForSelectQuery(sql, connection))
            End If
        End If

        Return numberOfComputers

    End Function
#End Region

#Region "Experiments"

    Public Function Database_NumberOfTasksForExperimentID(ByVal experimentID As Integer, _
                                                          Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        ' Starts at -1 so a missing query or database object can be told apart from an experiment
        ' with zero tasks. The same -1 is also passed as an argument to GetSingleValueAsLong.
        Dim numberOfTasks As Long = -1

        Dim sql As String = clsDPTask.QueryStringForNumberOfTasksForExperimentID(experimentID)

        If sql <> "" Then

            If g_DBAccess IsNot Nothing Then
                numberOfTasks = g_DBAccess.GetSingleValueAsLong( _
                  sql, _
                  connection, _
                  -1, 60, True, "NumberOfTasksForExperimentID", False, False, False, "")
            End If
        End If

        Return numberOfTasks

    End Function

    Public Function Database_NumberOfTasksForSourceTaskID(ByVal taskID As Integer, _
                                                          Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        ' Same as the experiment count but keyed by source task ID. The only other difference is
        ' the label string passed to GetSingleValueAsLong, and -1 again marks a count that could
        ' not be read.
        Dim numberOfTasks As Long = -1

        Dim sql As String = clsDPTask.QueryStringForNumberOfTasksForSourceTaskID(taskID)

        If sql <> "" Then

            If g_DBAccess IsNot Nothing Then
                numberOfTasks = g_DBAccess.GetSingleValueAsLong( _
                  sql, _
                  connection, _
                  -1, 60, True, "NumberOfTasksForSourceTaskID", False, False, False, "")
            End If
        End If

        Return numberOfTasks

    End Function

#End Region

End Module
