' Computes and exposes a model's quality statistics and scores. It builds per-input sensitivity
' figures by merging the inputs of partial or segment models, or by averaging neural contributions
' per output. It reads lazily loaded per-data-set statistics, including a colored confusion-matrix
' table. It records training figures and turns validation or total statistics into experiment and
' project scores. Writes to the model record follow the same pattern: request a record lock with
' refresh, change fields, save through HandleChange, and release the lock in Finally.
Partial Class clsDPModel
    Inherits clsDPObject



#Region " Constructor and Destructor "



#End Region


#Region " BeforeDelete "


#End Region

#Region " Member Variables "

    'TrainingEpochOfBest is the number of the training epochs at which the model was generated
    '  it typically indicates the point at which the quality of validation data classification peaked

#End Region


#Region " Properties "


#End Region

#Region " Methods "

    ''' <summary>
    ''' Merges the input sensitivities of the models behind each input column into m_Inputs, then
    ''' turns the running totals into averages. Each source model is the one for the column's
    ''' SourceTaskID at subtask 0. Failures are recorded but the loops keep going, so errorMessage
    ''' holds only the last failure seen.
    ''' </summary>
    Public Function FinalizeStatistics_Inputs_CombinedPartialModels(
     ByVal inputColumns As List(Of clsDPProcessingDataColumn),
     ByVal outputColumns As List(Of clsDPProcessingDataColumn),
     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sourceExperimentIDStore As Integer = 1

        For Each inputColumn As clsDPProcessingDataColumn In inputColumns

            ' A missing source model makes the whole call fail, but later columns are still
            ' merged.
            Dim sourceModel As clsDPModel = Database_ModelForTaskID(inputColumn.SourceTaskID(), 0, connection)
            If Not sourceModel Is Nothing Then

                For Each inputModel As clsDPModelInput In sourceModel.Inputs(connection)

                    Dim found As Boolean = False
                    For Each destinationCategory As clsDPModelInput In m_Inputs

                        If destinationCategory.ExperimentColumnID = inputModel.ExperimentColumnID Then

                            found = True

                            ' An input already known from an earlier source model adds this
                            ' model's averages to its running totals, matched by
                            ' ExperimentColumnID.
                            If Not destinationCategory.IncreaseTotalSensitivities(inputModel.AveragePercentSensitivity, inputModel.AverageRelativeSensitivity) Then
                                success = False
                                errorMessage = "IncreaseTotalSensitivity failed."
                            End If

                        End If

                    Next destinationCategory

                    ' An input first seen in this source model is copied in as a new entry owned
                    ' by this model's ID.
                    If Not found Then

                        m_Inputs.Add(New clsDPModelInput(m_ID, inputModel, connection))

                    End If

                Next inputModel

                ' Second pass over every destination input: any input this source model lacks gets
                ' a zero contribution rather than being skipped. For example, if input A appears
                ' in two of three source models, its totals receive two real values and one zero.
                For Each destinationCategory As clsDPModelInput In m_Inputs

                    Dim found As Boolean = False
                    For Each inputModel As clsDPModelInput In sourceModel.Inputs(connection)

                        If destinationCategory.ExperimentColumnID = inputModel.ExperimentColumnID Then
                            found = True
                        End If

                    Next inputModel

                    If Not found Then
                        ' Zero contribution for an input this source model does not use.
                        If Not destinationCategory.IncreaseTotalSensitivities(0, 0) Then
                            success = False
                            errorMessage = "IncreaseTotalSensitivity(0) failed."
                        End If
                    End If


                Next destinationCategory

            Else
                success = False
                errorMessage = "Could not find input model."
            End If

            sourceExperimentIDStore = sourceExperimentIDStore + 1

        Next inputColumn

        ' Totals become averages only when every merge step succeeded, so a failed merge leaves
        ' the inputs holding raw totals.
        If success Then
            For Each destinationCategory As clsDPModelInput In m_Inputs
                If Not destinationCategory.ConvertTotalSensitivitiesToAverage(connection) Then
                    success = False
                    errorMessage = "ConvertTotalSensitivityToAverage failed."
                End If
            Next destinationCategory
        End If


        ' Reports the failure with the last error message; nothing is reported when success is
        ' True.
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        Return success

    End Function

    ''' <summary>
    ''' Like the partial-model merge, except each source model is looked up by the column's own
    ''' TaskID and SubtaskNumber. Every segment must use the same set of inputs as the first one.
    ''' </summary>
    Public Function FinalizeStatistics_Inputs_CombinedSegments(
     ByVal inputColumns As List(Of clsDPProcessingDataColumn),
     ByVal outputColumns As List(Of clsDPProcessingDataColumn),
     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""
        Dim sourceExperimentIDStore As Integer = 1

        For Each inputColumn As clsDPProcessingDataColumn In inputColumns

            Dim sourceModel As clsDPModel = Database_ModelForTaskID(inputColumn.TaskID(), inputColumn.SubtaskNumber(), connection)
            If Not sourceModel Is Nothing Then

                For Each inputModel As clsDPModelInput In sourceModel.Inputs(connection)

                    Dim found As Boolean = False
                    For Each destinationCategory As clsDPModelInput In m_Inputs

                        If destinationCategory.ExperimentColumnID = inputModel.ExperimentColumnID Then

                            found = True

                            ' Adds this segment model's averages to the running totals of the
                            ' matching input.
                            If Not destinationCategory.IncreaseTotalSensitivities(inputModel.AveragePercentSensitivity, inputModel.AverageRelativeSensitivity) Then
                                success = False
                                errorMessage = "IncreaseTotalSensitivity failed."
                            End If

                        End If

                    Next destinationCategory

                    If Not found Then

                        ' Only the first column (counter still 1) may introduce inputs. A new
                        ' input in any later segment means the segments differ, so the merge
                        ' fails. The counter also advances when a segment model is missing.
                        If sourceExperimentIDStore = 1 Then
                            m_Inputs.Add(New clsDPModelInput(m_ID, inputModel, connection))
                        Else
                            success = False
                            errorMessage = "Different inputs used in different segments."
                        End If
                    End If

                Next inputModel

            Else
                success = False
                errorMessage = "Could not find input model."
            End If

            sourceExperimentIDStore = sourceExperimentIDStore + 1

        Next inputColumn

        ' Converts totals to averages only if every segment merged cleanly.
        If success Then
            For Each destinationCategory As clsDPModelInput In m_Inputs
                If Not destinationCategory.ConvertTotalSensitivitiesToAverage(connection) Then
                    success = False
                    errorMessage = "ConvertTotalSensitivityToAverage failed."
                End If
            Next destinationCategory
        End If


        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        Return success

    End Function

    ''' <summary>
    ''' Builds one model input per input column. Its sensitivities are the mean, over all output
    ''' columns, of the stored neural contribution for that input/output pair. For example, with two
    ''' outputs whose percent sensitivities are 30 and 50, the input gets 40.
    ''' </summary>
    Public Function FinalizeStatistics_Inputs_NeuralModel(
     ByVal inputColumns As List(Of clsDPProcessingDataColumn),
     ByVal outputColumns As List(Of clsDPProcessingDataColumn),
     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        ' One-based position of the input, passed to each new clsDPModelInput. It advances even
        ' when the input is not added, so positions stay aligned with inputColumns.
        Dim inputIndex As Integer = 1
        For Each inputColumn As clsDPProcessingDataColumn In inputColumns

            Dim currentPercentSensitivity As Double = 0
            Dim currentRelativeSensitivity As Double = 0

            For Each outputColumn As clsDPProcessingDataColumn In outputColumns

                ' After the first missing contribution, no further lookups are made for any pair,
                ' and no more inputs are added.
                If success Then

                    ' Contributions are keyed by the experiment column IDs of the input and the
                    ' output.
                    Dim neuralOutputContribution As clsDPNeuralOutputContribution = Database_NeuralOutputContributionForInputOutputPair(CInt(inputColumn.ExperimentColumnID), CInt(outputColumn.ExperimentColumnID), connection)
                    If Not neuralOutputContribution Is Nothing Then

                        currentPercentSensitivity = currentPercentSensitivity + neuralOutputContribution.PercentSensitivity
                        currentRelativeSensitivity = currentRelativeSensitivity + neuralOutputContribution.RelativeSensitivity

                    Else
                        success = False
                        errorMessage = "Could not determine input sensitivity."
                    End If

                End If

            Next outputColumn

            If success Then
                ' Sums are divided by the output count to give per-output averages.
                m_Inputs.Add(New clsDPModelInput(m_ID, inputColumn.ExperimentColumn(), inputIndex, currentPercentSensitivity / outputColumns.Count(), currentRelativeSensitivity / outputColumns.Count(), connection))
            End If

            inputIndex = inputIndex + 1

        Next inputColumn

        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")

        Return success

    End Function


    ''' <summary>
    ''' Moves a model whose experiment processing is complete into ProjectProcessingPending, once it
    ''' has confirmed that a project task exists. It fails if the state is different or no task ID
    ''' is set.
    ''' </summary>
    Public Function GenerateProjectStatisticsTask(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        If m_State <> ModelStateEnum.ExperimentProcessingCompleted Then

            success = False
            errorMessage = "Model not in expected state."

        ElseIf m_TaskID <= 0 Then

            success = False
            errorMessage = "Task ID not set."

        Else

            Dim task As clsDPTask = Database_TaskForID(m_TaskID, connection)
            If task Is Nothing Then

                success = False
                errorMessage = "Source task not found."

            Else

                Dim processingCompletedStateAlreadyExists As Boolean = False
                ' GetProjectTask fills processingCompletedStateAlreadyExists, success and
                ' errorMessage through its ByRef parameters, so success here comes from that call.
                Dim projectTask As clsDPTask = task.GetProjectTask(processingCompletedStateAlreadyExists, success, errorMessage, connection)
                If success Then

                    ' If project processing was already completed, the model state is left
                    ' unchanged and the call still succeeds.
                    If Not processingCompletedStateAlreadyExists Then

                        If projectTask Is Nothing Then
                            success = False
                            errorMessage = "Project task not found."
                        Else
                            ' The state changes only when a project task was actually returned.
                            If Not SetState(ModelStateEnum.ProjectProcessingPending, connection, False) Then
                                success = False
                                errorMessage = "Could not set state."
                            End If
                        End If

                    End If

                Else

                    ' Keeps any message GetProjectTask produced and adds a generic one only when
                    ' it left none.
                    If errorMessage = "" Then
                        errorMessage = "GetProjectTask failed."
                    End If

                End If

            End If

        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)

        Return success

    End Function


    ''' <summary>
    ''' Replaces every statistics set from Training through Total, inclusive, with new objects sized
    ''' for m_NumberOfClasses. Any existing sets are overwritten. As written it always returns True.
    ''' </summary>
    Private Function GenerateStatisticsSets(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        For dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Training To clsDPDataAllocation.DataAllocationSetEnum.Total
            m_Statistics(dataAllocationSet) = New clsDPModelStatistics(m_ID, dataAllocationSet, m_NumberOfClasses, connection)
        Next dataAllocationSet

        Return success

    End Function

    ''' <summary>
    ''' Returns Nothing when the statistics cannot be loaded.
    ''' </summary>
    Public ReadOnly Property Statistics(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPModelStatistics
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet)
            Else
                Return Nothing
            End If
        End Get
    End Property
    ''' <summary>
    ''' The statistics readers below all load the statistics on demand first. Each returns the value
    ''' from the requested data set, or -1 when loading fails, so callers must treat -1 as
    ''' "unavailable" rather than as a real metric.
    ''' </summary>
    Public ReadOnly Property Statistics_AverageAreaUnderROCCurve(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).AverageAreaUnderROCCurve()
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_AverageClassPercentCorrect(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).AverageClassPercentCorrect()
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_AverageCorrelation(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).AverageCorrelation()
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_AverageNormalizedMeanAbsoluteError(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).AverageNormalizedMeanAbsoluteError()
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_AverageNormalizedRootMeanSquaredError(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).AverageNormalizedRootMeanSquaredError()
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_AverageMeanAbsoluteError(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).AverageMeanAbsoluteError()
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_AverageRootMeanSquaredError(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).AverageRootMeanSquaredError()
            Else
                Return -1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Indexes are zero-based class numbers: the desired (true) class comes first, then the output
    ''' (predicted) class.
    ''' </summary>
    Public ReadOnly Property Statistics_ConfusionMatrix(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, ByVal desiredIndex As Integer, ByVal outputIndex As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).ConfusionMatrix(desiredIndex, outputIndex)
            Else
                Return -1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Fills matrixTable with one row per output class and one numeric column per desired class. It
    ''' also fills colorArray with a cell shade proportional to each count's share of its class
    ''' total. Any exception is caught and turns into a failed result.
    ''' </summary>
    Public Function Statistics_ConfusionMatrixTable(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, ByRef matrixTable As DataTable, ByRef colorArray As System.Drawing.Color(,), Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Dim success As Boolean = True
        Try

            If Storage_LoadStatistics(True, connection, False) Then


                ' The caller may pass Nothing; a new table is created and handed back through the
                ' ByRef parameter.
                If matrixTable Is Nothing Then
                    matrixTable = New DataTable
                End If

                ' Removes both the rows and the columns, so a table reused from an earlier call
                ' cannot keep a stale layout.
                matrixTable.Clear()
                matrixTable.Columns.Clear()
                Dim matrixColumn As DataColumn = New DataColumn
                matrixColumn.DataType = System.Type.GetType("System.String")
                ' First column holds the row labels, such as "Out #1".
                matrixColumn.ColumnName = " "
                matrixTable.Columns.Add(matrixColumn)
                ' Column headers are one-based, so desired class 0 appears as "Des #1".
                For desiredIndex As Integer = 0 To NumberOfClasses() - 1
                    matrixColumn = New DataColumn
                    matrixColumn.DataType = System.Type.GetType("System.Double")
                    matrixColumn.ColumnName = "Des #" & (desiredIndex + 1).ToString()
                    matrixTable.Columns.Add(matrixColumn)
                Next desiredIndex

                Dim confusionMatrixTotalSize As Long = 0
                Dim correctlyClassifiedSize As Long = 0
                ' Running per-class totals used later to turn each count into a percentage.
                Dim outputTotals() As Long = New Long((NumberOfClasses() - 1)) {}
                For outputIndex As Integer = 0 To NumberOfClasses() - 1
                    outputTotals(outputIndex) = 0
                Next outputIndex

                For outputIndex As Integer = 0 To NumberOfClasses() - 1
                    Dim row As DataRow = matrixTable.NewRow()
                    row(0) = "Out #" & (outputIndex + 1).ToString()

                    For desiredIndex As Integer = 0 To NumberOfClasses() - 1
                        ' Column desiredIndex + 1 holds the count, because column 0 holds the row
                        ' label.
                        row((desiredIndex + 1)) = Statistics_ConfusionMatrix(dataAllocationSet, desiredIndex, outputIndex)
                        outputTotals(desiredIndex) = outputTotals(desiredIndex) + Statistics_ConfusionMatrix(dataAllocationSet, desiredIndex, outputIndex)
                        confusionMatrixTotalSize = confusionMatrixTotalSize + Statistics_ConfusionMatrix(dataAllocationSet, desiredIndex, outputIndex)
                        If outputIndex = desiredIndex Then
                            correctlyClassifiedSize = correctlyClassifiedSize + Statistics_ConfusionMatrix(dataAllocationSet, desiredIndex, outputIndex)
                        End If
                    Next desiredIndex

                    matrixTable.Rows.Add(row)

                Next outputIndex

                ' Replaces whatever array the caller passed with a fresh NumberOfClasses by
                ' NumberOfClasses array.
                ReDim colorArray(NumberOfClasses() - 1, NumberOfClasses() - 1)


                'determine the matrix color
                Dim toPercent As Double
                Dim color As System.Drawing.Color = System.Drawing.Color.White
                For outputIndex As Integer = 0 To NumberOfClasses() - 1
                    For desiredIndex As Integer = 0 To NumberOfClasses() - 1

                        ' A class with a zero total has no percentage to shade by, so its cells
                        ' are light gray, which also avoids dividing by zero.
                        If outputTotals(outputIndex) > 0 Then

                            ' toPercent is the count as a percentage of the class total, from 0 to
                            ' 100, so 255 minus it stays within the valid 0..255 color range.
                            toPercent = Statistics_ConfusionMatrix(dataAllocationSet, outputIndex, desiredIndex, connection) / outputTotals(outputIndex) * 100

                            'color diagonal slightly different from the rest
                            If desiredIndex = outputIndex Then
                                ' Diagonal cells fade toward green. At 40 percent the color is
                                ' RGB(215, 245, 215); at 100 percent it is RGB(155, 230, 155).
                                color = System.Drawing.Color.FromArgb(CInt(255 - toPercent), CInt(255 - toPercent / 4), CInt(255 - toPercent))
                            Else
                                ' Off-diagonal cells fade toward red. At 40 percent the color is
                                ' RGB(245, 215, 215).
                                color = System.Drawing.Color.FromArgb(CInt(255 - toPercent / 4), CInt(255 - toPercent), CInt(255 - toPercent))
                            End If

                            colorArray(outputIndex, desiredIndex) = color

                        Else


                            colorArray(outputIndex, desiredIndex) = System.Drawing.Color.LightGray

                        End If

                    Next desiredIndex
                Next outputIndex

            Else
                success = False
            End If

        Catch ex As Exception
            success = False
        End Try

        Return success
    End Function

    ''' <summary>
    ''' Returns one bucket of the error distribution for the data set, or -1 when the statistics
    ''' cannot be loaded.
    ''' </summary>
    Public ReadOnly Property Statistics_ErrorDistribution(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, ByVal index As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).ErrorDistribution(index)
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_MaximumAbsoluteError(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).MaximumAbsoluteError()
            Else
                Return -1
            End If
        End Get
    End Property
    Public ReadOnly Property Statistics_PercentCorrect(ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Storage_LoadStatistics(True, connection, False) Then
                Return m_Statistics(dataAllocationSet).PercentCorrect()
            Else
                Return -1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Training figures are set together through SetTrainingStatistics.
    ''' </summary>
    ReadOnly Property TrainingEpochs() As Integer
        Get
            Return m_TrainingEpochs
        End Get
    End Property
    ReadOnly Property TrainingEpochOfBest() As Integer
        Get
            Return m_TrainingEpochOfBest
        End Get
    End Property
    ReadOnly Property TrainingSeconds() As Integer
        Get
            Return m_TrainingSeconds
        End Get
    End Property
    ''' <summary>
    ''' Stores the training epoch count, best epoch and duration on the model and saves them. The
    ''' lock is released even if saving throws.
    ''' </summary>
    Public Function SetTrainingStatistics(ByVal trainingEpochs As Integer, ByVal trainingEpochOfBest As Integer, ByVal trainingSeconds As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' The refresh reloads the core values before the three fields are overwritten, so the save
        ' writes these values over the latest stored record.
        If Storage_RequestRecordLockAndRefresh(connection) Then
            'A record lock has been obtained and the core values have been refreshed

            Try

                m_TrainingEpochs = trainingEpochs
                m_TrainingEpochOfBest = trainingEpochOfBest
                m_TrainingSeconds = trainingSeconds

                'HandleChange routine is called to save the core values to the database
                success = HandleChange(connection)

            Catch ex As Exception
                success = False
            Finally
                ' The record lock is always released, whether the save succeeded, failed or threw.
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If


        Return success
    End Function

    ''' <summary>
    ''' Adds this model's experiment score, tagged with its partial index, to the neural
    ''' contribution of every input. This happens only for experiment-level models, meaning those
    ''' with m_ExperimentID above zero and subtask number 0; otherwise it succeeds without doing
    ''' anything.
    ''' </summary>
    Protected Function UpdateNeuralModelContributions(
    Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        'Factor the experiment score into all of the m_Inputs() of the experiment.

        If m_ExperimentID > 0 AndAlso m_SubtaskNumber = 0 Then

            For Each input As clsDPModelInput In m_Inputs
                ' A failing input does not stop the others from being updated.
                If Not input.AddNeuralModelContribution(m_ExperimentScore, m_PartialIndex, connection) Then
                    success = False
                    errorMessage = "AddNeuralModelContribution failed."
                End If
            Next input

        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)

        Return success

    End Function


    ''' <summary>
    ''' Records one classified row (desired class and output class) into the statistics of the given
    ''' data set.
    ''' </summary>
    Public Function UpdateOutputStatisticsForRow(ByVal selectedDesiredIndex As Integer, ByVal selectedOutputIndex As Integer, ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        Try

            ' Fails, rather than throwing, when the statistics cannot be loaded or the requested
            ' set was never created.
            If Storage_LoadStatistics(True, connection, False) AndAlso Not m_Statistics(dataAllocationSet) Is Nothing Then

                If Not m_Statistics(dataAllocationSet).UpdateOutputStatisticsForRow(selectedDesiredIndex, selectedOutputIndex) Then
                    success = False
                    errorMessage = "Stat.UpdateOutputStatisticsForRow failed."
                End If

            Else
                success = False
                errorMessage = "Statistics not allocated."
            End If

        Catch ex As Exception
            success = False
            ' The exception text replaces the generic message so the failure report shows the
            ' cause.
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        End Try

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)

        Return success

    End Function

    ''' <summary>
    ''' Auto-promotes the first model that the experiment-score query returns. If that model was
    ''' newly promoted, it then reverts every other auto-promoted model in the experiment to not
    ''' promoted. Models promoted by other means are never touched.
    ''' </summary>
    Public Shared Function AutopromoteBestModelForExperiment(
     ByVal experimentID As Integer,
     Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True

        ' NoWait means that if another caller holds the semaphore, nothing is done and the
        ' function still returns True.
        If g_DBAccess.GetSemaphore("AutopromoteModel", connection, clsDPDatabaseSemaphore.SemaphoreWaitTypeEnum.NoWait, 1, False, clsDPDatabaseSemaphore.SemaphoreErrorReportingEnum.ReportAll) Then

            Try

                Dim modelPromoted As Boolean = False

                ' An empty query string counts as a failure.
                Dim qs As String = QueryStringForExperimentScore(experimentID, False)
                If qs <> "" Then
                    Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qs, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                    If Not ds Is Nothing Then
                        Try
                            If Not ds.EOF() Then
                                Dim sortedModel As New clsDPModel(ds)
                                ' A model already promoted, automatically or otherwise, is left as
                                ' it is, and the demotion pass is then skipped.
                                If sortedModel.PromotionState = PromotionStateEnum.NotPromoted Then
                                    If sortedModel.SetPromotionState(PromotionStateEnum.AutoPromoted, connection) Then
                                        modelPromoted = True
                                    Else
                                        success = False
                                    End If
                                End If
                                ' Each model built from a row releases its resources before the
                                ' data set is closed.
                                sortedModel.ReleaseResources()
                            End If
                        Catch ex As Exception
                            success = False
                        Finally
                            ds.Close()
                            ds = Nothing
                        End Try
                    Else
                        success = False
                    End If
                Else
                    success = False
                End If

                ' Demotion runs only when this call promoted a model, so repeated calls with an
                ' unchanged top model do no extra writes.
                If modelPromoted Then
                    'demote all other models in the experiment

                    qs = QueryStringForExperimentScore(experimentID, True)
                    If qs <> "" Then
                        Dim ds As clsDPDataSetWrapper = g_DBAccess.GetDataSetWrapper(qs, connection, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                        If Not ds Is Nothing Then
                            Try
                                ' The first row of this result is taken to be the model just
                                ' promoted, so it is skipped.
                                Dim topModel As Boolean = True
                                ' Stops at the first failed demotion; rows after it are not
                                ' visited.
                                While Not ds.EOF() AndAlso success
                                    Dim sortedModel As New clsDPModel(ds)
                                    If topModel Then
                                        topModel = False
                                    Else
                                        ' Only auto-promoted models are demoted.
                                        If sortedModel.PromotionState = PromotionStateEnum.AutoPromoted Then
                                            If Not sortedModel.SetPromotionState(PromotionStateEnum.NotPromoted, connection) Then
                                                success = False
                                            End If
                                        End If
                                    End If
                                    sortedModel.ReleaseResources()
                                    ds.MoveNext()
                                End While
                            Catch ex As Exception
                                success = False
                            Finally
                                ds.Close()
                                ds = Nothing
                            End Try
                        Else
                            success = False
                        End If
                    Else
                        success = False
                    End If

                End If

            Catch ex As Exception
                success = False
            Finally
                ' The semaphore is released in Finally, so an exception cannot leave it held.
                g_DBAccess.ReleaseSemaphore("AutopromoteModel", connection, True, False, True)
            End Try

        End If

        ' Returns True when the semaphore was not acquired.
        Return success

    End Function

    ''' <summary>
    ''' Recomputes the experiment score from the validation statistics and stores it. The score is
    ''' scaled by 100, so a validation score of 0.8734 is kept as 87.34. When deferHandleChange is
    ''' True, the new values are changed in memory but not saved.
    ''' </summary>
    Public Function UpdateExperimentScore(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferHandleChange As Boolean = False) As Boolean

        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection) Then

            Try

                Dim score As Double
                Dim scoreBasis As String
                score = 0
                scoreBasis = ""

                ' If the statistics cannot be loaded, success becomes False and the stored score
                ' is left unchanged.
                If Storage_LoadStatistics(False, Nothing, False) Then
                    score = m_Statistics(clsDPDataAllocation.DataAllocationSetEnum.Validation).Score(scoreBasis)
                Else
                    success = False
                End If

                'Multiply by 100 so that the value can be
                '  indexed in the database
                score = score * 100

                ' Nothing is written when neither the score nor its basis string has changed.
                If success AndAlso (score <> m_ExperimentScore OrElse scoreBasis <> m_ExperimentScoreBasisString) Then

                    ' Only a change in the score itself updates the fields, so a new basis string
                    ' with an equal score leaves the record untouched. The processing seconds are
                    ' captured at the moment the score changes.
                    If score <> m_ExperimentScore Then
                        m_ExperimentScore = score
                        m_ExperimentScoreBasisString = scoreBasis
                        m_ExperimentScoreProcessingSeconds = Database_ProcessingSecondsForExperimentID(m_ExperimentID, connection)

                        If Not deferHandleChange Then
                            If Not HandleChange(connection) Then
                                success = False
                            End If
                        End If

                    End If

                End If

            Catch ex As Exception
                success = False
            Finally
                ' The lock is released in every case, including when HandleChange is deferred or
                ' throws.
                Storage_ReleaseRecordLock(connection)
            End Try

        Else
            success = False
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)
        Return success

    End Function

    ''' <summary>
    ''' Recomputes the project score from the Total statistics set, also scaled by 100, and saves it
    ''' unless deferHandleChange is True.
    ''' </summary>
    Public Function UpdateProjectScore(ByVal newProjectStatisticsAvailable As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferHandleChange As Boolean = False) As Boolean

        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection) Then
            'A record lock has been obtained and the core values have been refreshed

            Try

                'A new critera was put in place on Oct 1 2008 so that the processing score
                '  does not get changed when an experiment is going through it's last step.
                'Otherwise the projectscore for training may go SLIGHTLY lower when the training would otherwise be the best.
                '  [note that the new criteria violates normal expectations where a model that has changed is reset.]

                'Important Note: While it is true that the model that has completed the experiment
                '  will lock in the project score, all other models can still change
                '  because all models do not complete at exactly the same time, other models
                '  CAN become better or worse during the time when another model completes the experiment.
                'Another important note: becuase training and validation are both done when a model is createed,
                '  in reality a model is ready to promote at that time.

                If newProjectStatisticsAvailable OrElse (m_State = ModelStateEnum.ProjectProcessingPending) OrElse (m_State = ModelStateEnum.ProjectProcessingCompleted) Then

                    ' This branch is reached only when the caller reports new project statistics
                    ' or the model is already in a project processing state, so other models keep
                    ' their project score.
                    Dim score As Double
                    Dim scoreBasis As String
                    score = 0
                    scoreBasis = ""

                    ' Uses the Total data set, unlike the experiment score, which uses Validation.
                    If Storage_LoadStatistics(False, Nothing, False) Then
                        score = m_Statistics(clsDPDataAllocation.DataAllocationSetEnum.Total).Score(scoreBasis)
                    Else
                        success = False
                    End If

                    'Multiply by 100 so that the value can be
                    '  indexed in the database
                    score = score * 100

                    ' Unlike the experiment score, a change in the basis string alone is also
                    ' stored and saved.
                    If success AndAlso (score <> m_ProjectScore OrElse scoreBasis <> m_ProjectScoreBasisString) Then

                        If score <> m_ProjectScore Then m_ProjectScore = score
                        m_ProjectScoreBasisString = scoreBasis
                        ' When deferHandleChange is True, the updated fields stay in memory for
                        ' the caller to save.
                        If Not deferHandleChange Then
                            If Not HandleChange(connection) Then success = False
                        End If

                    End If

                End If

            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try

        Else
            success = False
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)
        Return success

    End Function

#End Region

End Class
