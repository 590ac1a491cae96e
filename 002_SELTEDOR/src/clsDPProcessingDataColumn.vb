' Wraps one column of a processing data table so that a single row's value can be moved between
' the table and an experiment column's running statistics. A row is read or written through the
' table, held here as a current value plus a null flag, and then fed to the experiment column by
' UpdateStatisticsWithCurrentValue, so the table must be positioned on the intended row before
' each call. Nearly every other member forwards to the experiment column and returns a fixed
' fallback when none is attached. FinalizeStatistics moves the column from single-pass to
' multi-pass state, and UpdateCovariance only runs once both columns have reached single-pass
' state. This is what lets covariance use the other column's finished mean on a later pass.
Imports clsDPDataAllocation
Imports clsDPExperimentColumn

Friend Class clsDPProcessingDataColumn
    Implements IComparable(Of clsDPProcessingDataColumn)

    ''' <summary>
    ''' Factor applied in ScoreMultiplier when boosting is requested and the experiment column has
    ''' no neural contributions recorded yet. For example, a score of 80 gives 0.8, and the boost
    ''' raises it to 1.2.
    ''' </summary>
    Public Const BOOST_UNTESTED_INPUTS_MULTIPLIER As Double = 1.5

    ''' <summary>
    ''' Name used to address the value in the data table on read and write.
    ''' </summary>
    Protected m_ColumnName As String
    Protected m_DisplayName As String

    Protected m_DataTable As clsDPProcessingDataTable
    ''' <summary>
    ''' Last value read, written or set for the current row; Clear and SetCurrentValueToNull pair it
    ''' with 0 whenever the null flag is set.
    ''' </summary>
    Protected m_CurrentValue As Double
    Protected m_CurrentValueIsNull As Boolean

    ''' <summary>
    ''' Source of every forwarded property and statistic; most members fall back to a constant when
    ''' it is Nothing.
    ''' </summary>
    Protected m_ExperimentColumn As clsDPExperimentColumn
    ''' <summary>
    ''' Filled only by the task-column constructor; the experiment-column constructor leaves this
    ''' and the subtask number at 0 from Clear.
    ''' </summary>
    Protected m_TaskID As Integer
    Protected m_SubtaskNumber As Integer

    Public Sub New()

        ' Starts from the Clear defaults, so the data table and experiment column are Nothing and
        ' the value is null.
        Clear()

    End Sub

    ''' <summary>
    ''' Builds the column from a task column, resolving its name, display name and experiment column
    ''' through the optional connection, and keeps the task and subtask identifiers.
    ''' </summary>
    Public Sub New(taskColumn As clsDPTaskColumn, dataTable As clsDPProcessingDataTable, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        ' Clear runs first so anything the task column does not supply, such as the current value,
        ' starts from the null state.
        Clear()

        m_DataTable = dataTable
        m_ColumnName = taskColumn.ColumnName(connection)
        m_DisplayName = taskColumn.DisplayName(connection)
        m_ExperimentColumn = taskColumn.ExperimentColumn(connection)
        m_TaskID = taskColumn.TaskID
        m_SubtaskNumber = taskColumn.SubtaskNumber

    End Sub

    Public Sub New(experimentColumn As clsDPExperimentColumn, dataTable As clsDPProcessingDataTable)

        Clear()

        'Assume that the tables only contains entries in task columns
        'that reference this experiment column.

        m_DataTable = dataTable
        m_ColumnName = experimentColumn.ColumnName
        m_DisplayName = experimentColumn.DisplayName
        m_ExperimentColumn = experimentColumn

    End Sub

    ''' <summary>
    ''' Resets every field to its empty state, with a null current value and no table or experiment
    ''' column. It always returns True.
    ''' </summary>
    Public Function Clear() As Boolean

        Const blnSuccess As Boolean = True

        m_ColumnName = ""
        m_DisplayName = ""
        m_DataTable = Nothing

        m_CurrentValue = 0
        m_CurrentValueIsNull = True

        m_ExperimentColumn = Nothing
        m_TaskID = 0
        m_SubtaskNumber = 0

        Clear = blnSuccess

    End Function

    ''' <summary>
    ''' Orders columns by experiment column ID, returning -1, 0 or 1. For example, IDs 7 and 3 give
    ''' Sign(4) = 1. Both columns need an experiment column attached.
    ''' </summary>
    Public Function CompareTo(otherColumn As clsDPProcessingDataColumn) As Integer Implements IComparable(Of clsDPProcessingDataColumn).CompareTo

        Return Math.Sign(m_ExperimentColumn.ID - otherColumn.m_ExperimentColumn.ID)

    End Function

    Public ReadOnly Property ColumnName As String

        Get
            ColumnName = m_ColumnName
        End Get
    End Property

    ''' <summary>
    ''' For Boolean columns any nonzero stored value reads as 1 and zero reads as 0, so 0.3 becomes
    ''' 1. Other value types return the stored value unchanged. Statistics and covariance updates
    ''' read this property, so they see the 0/1 form.
    ''' </summary>
    Public ReadOnly Property CurrentValue As Double
        Get

            If ValueType = clsDPProjectColumn.ValueTypeEnum.BooleanValues Then
                ' IIf returns Object, which is converted back to Double when it is assigned to the
                ' property.
                CurrentValue = IIf(m_CurrentValue <> 0, 1, 0)
            Else
                CurrentValue = m_CurrentValue
            End If

        End Get
    End Property
    Public ReadOnly Property CurrentValueIsNull As Boolean
        Get
            CurrentValueIsNull = m_CurrentValueIsNull
        End Get
    End Property


    Public ReadOnly Property DisplayName As String
        Get
            DisplayName = m_DisplayName
        End Get
    End Property

    Public ReadOnly Property ExperimentColumn As clsDPExperimentColumn
        Get
            ExperimentColumn = m_ExperimentColumn
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when no experiment column is attached, which is also how HasNeededNeuralPotentials
    ''' sees a desired column that has none.
    ''' </summary>
    Public ReadOnly Property ExperimentColumnID As Long
        Get
            If Not m_ExperimentColumn Is Nothing Then
                ExperimentColumnID = m_ExperimentColumn.ID
            Else
                ExperimentColumnID = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' The flag is passed through to the experiment column; without one the result is 0 whatever
    ''' the flag is.
    ''' </summary>
    Public ReadOnly Property ImprovementChainColumnID(Optional ByVal setToSelfIfUnset As Boolean = False) As Integer
        Get
            If Not m_ExperimentColumn Is Nothing Then
                ImprovementChainColumnID = m_ExperimentColumn.ImprovementChainColumnID(setToSelfIfUnset)
            Else
                ImprovementChainColumnID = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing rather than an empty list when no experiment column is attached, so callers
    ''' must check before iterating.
    ''' </summary>
    Public ReadOnly Property InputColumnList As List(Of clsDPInputColumn)
        Get
            If Not m_ExperimentColumn Is Nothing Then
                InputColumnList = m_ExperimentColumn.InputColumnList
            Else
                InputColumnList = Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reports True when no experiment column is attached, unlike IsValid, which fails in that
    ''' case.
    ''' </summary>
    Public ReadOnly Property IsAvailable As Boolean
        Get
            If Not m_ExperimentColumn Is Nothing Then
                IsAvailable = m_ExperimentColumn.IsAvailable
            Else
                IsAvailable = True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Checks, in order, that an experiment column and a data table are attached, then optionally
    ''' that the column is available. The first failure sets errorMessage; on success errorMessage
    ''' is left as the caller passed it.
    ''' </summary>
    Public Function IsValid(Optional ByVal checkAvailability As Boolean = False, Optional ByRef errorMessage As String = "") As Boolean

        Dim blnSuccess As Boolean = True

        If m_ExperimentColumn Is Nothing Then
            blnSuccess = False
            errorMessage = "Experiment column not loaded."
        ElseIf m_DataTable Is Nothing Then
            blnSuccess = False
            errorMessage = "Data table not loaded."
        Else
            If checkAvailability Then
                If Not m_ExperimentColumn.IsAvailable Then
                    blnSuccess = False
                    errorMessage = "Experiment column not available."
                End If
            End If
        End If

        IsValid = blnSuccess

    End Function

    Public ReadOnly Property NeuralContributionCount As Integer
        Get
            If Not m_ExperimentColumn Is Nothing Then
                NeuralContributionCount = m_ExperimentColumn.NeuralContributionCount
            Else
                NeuralContributionCount = 0
            End If
        End Get
    End Property

    Public ReadOnly Property ProcessingDepth As Integer
        Get
            If Not m_ExperimentColumn Is Nothing Then
                ProcessingDepth = m_ExperimentColumn.ProcessingDepth
            Else
                ProcessingDepth = 0
            End If
        End Get
    End Property

    Public ReadOnly Property SubtaskNumber As Integer
        Get
            SubtaskNumber = m_SubtaskNumber
        End Get
    End Property

    ''' <summary>
    ''' Requires a data table; this getter reads it directly without a Nothing check.
    ''' </summary>
    Public ReadOnly Property TableName As String
        Get
            TableName = m_DataTable.TableName
        End Get
    End Property

    ''' <summary>
    ''' Task the column was built from; SourceTaskID is a different value taken from the experiment
    ''' column.
    ''' </summary>
    Public ReadOnly Property TaskID As Integer
        Get
            TaskID = m_TaskID
        End Get

    End Property

    ''' <summary>
    ''' Forwards both arguments to the experiment column; returns an empty string when none is
    ''' attached.
    ''' </summary>
    Public ReadOnly Property UnaryEncodingSourceValue(Optional ByVal returnTrueOnly As Boolean = True, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Not m_ExperimentColumn Is Nothing Then
                UnaryEncodingSourceValue = m_ExperimentColumn.UnaryEncodingSourceValue(returnTrueOnly, connection)
            Else
                UnaryEncodingSourceValue = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Falls back to Unknown, which also makes CurrentValue skip the Boolean 0/1 mapping.
    ''' </summary>
    Public ReadOnly Property ValueType As clsDPProjectColumn.ValueTypeEnum
        Get
            If Not m_ExperimentColumn Is Nothing Then
                ValueType = m_ExperimentColumn.ValueType
            Else
                ValueType = clsDPProjectColumn.ValueTypeEnum.Unknown
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the current row's value for this column from the table, then adds it to the statistics
    ''' for the given allocation set. With no data table it does nothing and returns True.
    ''' </summary>
    Public Function ReadData_OneRow(dataAllocationSet As DataAllocationSetEnum,
                                Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If Not m_DataTable Is Nothing Then

            ' The value field and null flag are handed to ReadColumnValue, which is expected to
            ' fill them for the row the table is on.
            blnSuccess = m_DataTable.ReadColumnValue(m_ColumnName, m_CurrentValue, m_CurrentValueIsNull)

            If blnSuccess Then
                ' Statistics are updated only after a successful read, so a failed read never
                ' feeds a stale value into the totals.
                blnSuccess = UpdateStatisticsWithCurrentValue(dataAllocationSet, connection)
            End If

        End If

        ReadData_OneRow = blnSuccess

    End Function

    ''' <summary>
    ''' Prefers the experiment column's own report text and falls back to the display name.
    ''' </summary>
    Public Function ReportString() As String

        If Not m_ExperimentColumn Is Nothing Then
            ReportString = "Data for " & m_ExperimentColumn.ReportString
        Else
            ReportString = "Data for " & m_DisplayName
        End If

    End Function

    ''' <summary>
    ''' Converts the experiment column's percentage score into a multiplier by dividing by 100.
    ''' Without an experiment column it returns 0 and overwrites debugString with a marker. When
    ''' boosting is on, the boost is applied only to columns with zero neural contributions, and the
    ''' factor is appended to debugString.
    ''' </summary>
    Public Function ScoreMultiplier(Optional ByRef debugString As String = "", Optional ByVal modelPartialIndex As Integer = 0, Optional ByVal desiredColumnID As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal boostUntestedInputs As Boolean = False) As Double

        If Not m_ExperimentColumn Is Nothing Then
            ScoreMultiplier = m_ExperimentColumn.Score(debugString, modelPartialIndex, desiredColumnID, connection) / 100
            If boostUntestedInputs Then
                If m_ExperimentColumn.NeuralContributionCount = 0 Then
                    ScoreMultiplier *= clsDPProcessingDataColumn.BOOST_UNTESTED_INPUTS_MULTIPLIER
                    debugString = debugString & "*Boost(" & clsDPProcessingDataColumn.BOOST_UNTESTED_INPUTS_MULTIPLIER & ")"
                End If
            End If
        Else
            ScoreMultiplier = 0
            debugString = "NO EXP COL"
        End If

    End Function

    ''' <summary>
    ''' Forwards to the experiment column's own neural multiplier; without one it returns 0 and sets
    ''' rankingString to a marker.
    ''' </summary>
    Public Function ScoreMultiplier_Neural(Optional ByRef rankingString As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        If Not m_ExperimentColumn Is Nothing Then
            ScoreMultiplier_Neural = m_ExperimentColumn.ScoreMultiplier_Neural(rankingString, connection)
        Else
            ScoreMultiplier_Neural = 0
            rankingString = "NO EXP COL"
        End If

    End Function

    ''' <summary>
    ''' Sets a non-null value directly, bypassing the table; a later WriteData_OneRow call stores
    ''' it.
    ''' </summary>
    Public Function SetCurrentValue(newValue As Double) As Boolean

        Const blnSuccess As Boolean = True

        m_CurrentValue = newValue
        m_CurrentValueIsNull = False

        SetCurrentValue = blnSuccess

    End Function

    ''' <summary>
    ''' Value is zeroed alongside the null flag so that CurrentValue reads 0 for a null row.
    ''' </summary>
    Public Function SetCurrentValueToNull() As Boolean

        Const blnSuccess As Boolean = True

        m_CurrentValue = 0
        m_CurrentValueIsNull = True

        SetCurrentValueToNull = blnSuccess

    End Function

    Public Function SourceTaskID() As Integer
        If Not m_ExperimentColumn Is Nothing Then
            SourceTaskID = m_ExperimentColumn.SourceTaskID
        Else
            SourceTaskID = 0
        End If
    End Function

    ''' <summary>
    ''' Adds this column's and the other column's current values to the covariance kept by this
    ''' column's experiment column. The other column's mean for the same allocation set is needed,
    ''' which is why both columns must already have single-pass statistics.
    ''' </summary>
    Public Function UpdateCovariance(
       dataAllocationSet As DataAllocationSetEnum,
       otherColumn As clsDPProcessingDataColumn,
       Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        ' Fails when either column or the other column's experiment column is missing.
        If Not m_ExperimentColumn Is Nothing AndAlso
           Not otherColumn Is Nothing AndAlso
           Not otherColumn.m_ExperimentColumn Is Nothing Then

            ' Below single-pass state the update is skipped and True is returned, so an early pass
            ' over the rows leaves covariance untouched without reporting an error.
            If (m_ExperimentColumn.State >= clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable AndAlso
                otherColumn.State >= clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable) Then

                ' This column's value goes through CurrentValue, which applies the Boolean
                ' mapping. The other column's null flag is read from its field directly.
                blnSuccess = m_ExperimentColumn.UpdateCovarianceWithCurrentValues(
                    value:=CurrentValue,
                    valueIsNull:=CurrentValueIsNull,
                    otherColumnID:=otherColumn.m_ExperimentColumn.ID,
                    otherValue:=otherColumn.CurrentValue,
                    otherValueIsNull:=otherColumn.m_CurrentValueIsNull,
                    otherMean:=otherColumn.Statistics_Mean(dataAllocationSet, connection),
                    dataAllocationSet:=dataAllocationSet,
                    connection:=connection)

            End If

        Else
            blnSuccess = False
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Writes the current value and null flag into the table's current row, then adds the value to
    ''' the statistics the same way ReadData_OneRow does. Calling both for one row therefore passes
    ''' that value to the statistics twice. With no data table it does nothing and returns True.
    ''' </summary>
    Public Function WriteData_OneRow(dataAllocationSet As DataAllocationSetEnum,
                                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If Not m_DataTable Is Nothing Then

            blnSuccess = m_DataTable.WriteColumnValue(m_ColumnName, m_CurrentValue, m_CurrentValueIsNull)

            If blnSuccess Then
                blnSuccess = UpdateStatisticsWithCurrentValue(dataAllocationSet, connection)
            End If

        End If

        WriteData_OneRow = blnSuccess

    End Function

#Region "Training support"

    ''' <summary>
    ''' Forwards one output's sensitivity figures to the experiment column. A missing column or a
    ''' failed forward sets the message that is passed along with the outcome to
    ''' General_GenerateFailMessage.
    ''' </summary>
    Public Function AddNeuralOutputContribution(outputColumnID As Integer, outputRanking As Double, percentSensitivity As Double, relativeSensitivity As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True
        Dim errorMessage As String = ""

        If Not m_ExperimentColumn Is Nothing Then
            If Not m_ExperimentColumn.AddNeuralOutputContribution(outputColumnID, outputRanking, percentSensitivity, relativeSensitivity, connection) Then
                blnSuccess = False
                errorMessage = "AddNeuralOutputContribution failed."
            End If
        Else
            blnSuccess = False
            errorMessage = "Experiment column not set."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Records the correlation and high/low detection for one desired column on the experiment
    ''' column, with the same failure handling as AddNeuralOutputContribution.
    ''' </summary>
    Public Function AddNeuralPotential(desiredColumnID As Integer, correlation As Double, highLowDetection As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True
        Dim errorMessage As String = ""

        If Not m_ExperimentColumn Is Nothing Then
            If Not m_ExperimentColumn.AddNeuralPotential(desiredColumnID, correlation, highLowDetection, connection) Then
                blnSuccess = False
                errorMessage = "AddNeuralPotential failed."
            End If
        Else
            blnSuccess = False
            errorMessage = "Experiment column not set."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        Return blnSuccess

    End Function

    ''' <summary>
    ''' A null current value returns False before anything is forwarded. Without an experiment
    ''' column, a non-null value returns True with nothing recorded.
    ''' </summary>
    Public Function UpdateOutputStatisticsWithCurrentValueAndDesired(desiredValue As Double, dataAllocationSet As DataAllocationSetEnum, rowID As Integer, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If m_CurrentValueIsNull Then
            Return False
        End If

        If Not m_ExperimentColumn Is Nothing Then
            ' Passes the mapped CurrentValue with the desired value and row ID, so the experiment
            ' column can compare prediction and target row by row.
            blnSuccess = m_ExperimentColumn.UpdateOutputStatisticsWithCurrentValueAndDesired(
                                 CurrentValue, desiredValue, dataAllocationSet, rowID, connection)
        End If

        Return blnSuccess
    End Function

    ''' <summary>
    ''' Feeds the current value and null flag into the experiment column's statistics for one
    ''' allocation set. ReadData_OneRow and WriteData_OneRow reach the statistics through this
    ''' method. A missing experiment column counts as failure.
    ''' </summary>
    Public Function UpdateStatisticsWithCurrentValue(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If Not m_ExperimentColumn Is Nothing Then
            blnSuccess = m_ExperimentColumn.UpdateStatisticsWithCurrentValue(CurrentValue, CurrentValueIsNull, dataAllocationSet, connection)
        Else
            blnSuccess = False
        End If

        General_GenerateFailMessage(blnSuccess, "ProcessingDataColumn.UpdateStatisticsWithCurrentValue", "", "")
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Completes a pass of statistics on the experiment column, then advances its state one step.
    ''' Unavailable or ValuesAvailable becomes SinglePassStatisticsAvailable, SinglePass becomes
    ''' MultiPass, and MultiPass stays as it is. Two finalize passes are therefore needed before
    ''' covariance-based results are complete.
    ''' </summary>
    Public Function FinalizeStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "", Optional dataAllocation As clsDPDataAllocation = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        ' errorMessage is cleared first, so after a successful run the caller never sees text from
        ' an earlier call.
        errorMessage = ""
        If Not m_ExperimentColumn Is Nothing Then
            If Not m_ExperimentColumn.FinalizeStatistics(connection, errorMessage, dataAllocation) Then
                blnSuccess = False
                errorMessage = "Column FinalizeStatistics failed: " & errorMessage
            Else
                ' State is read after the experiment column's FinalizeStatistics has returned, so
                ' the step is taken from whatever state that call leaves.
                Select Case Me.State
                    Case clsDPExperimentColumn.ColumnStateEnum.Unavailable, clsDPExperimentColumn.ColumnStateEnum.ValuesAvailable
                        If Not m_ExperimentColumn.SetState(clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable, connection, True) Then
                            blnSuccess = False
                            errorMessage = "Set single pass failed."
                        End If
                    Case clsDPExperimentColumn.ColumnStateEnum.SinglePassStatisticsAvailable
                        If Not m_ExperimentColumn.SetState(clsDPExperimentColumn.ColumnStateEnum.MultiPassStatisticsAvailable, connection, True) Then
                            blnSuccess = False
                            errorMessage = "Set multi pass failed."
                        End If
                    Case clsDPExperimentColumn.ColumnStateEnum.MultiPassStatisticsAvailable
                End Select
            End If
        Else
            blnSuccess = False
            errorMessage = "Experiment column not avaiable."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        FinalizeStatistics = blnSuccess

    End Function

    ''' <summary>
    ''' Returns True only when the experiment column holds a neural potential for every desired
    ''' column's experiment column ID. The loop does not stop at the first miss, so every check
    ''' runs. An empty list, or no experiment column at all, gives True.
    ''' </summary>
    Public Function HasNeededNeuralPotentials(desiredList As List(Of clsDPProcessingDataColumn), Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If Not m_ExperimentColumn Is Nothing Then
            For Each desiredColumn As clsDPProcessingDataColumn In desiredList
                If Not m_ExperimentColumn.HasNeuralPotentialForDesiredID(desiredColumn.ExperimentColumnID, connection) Then
                    blnSuccess = False
                End If
            Next
        End If

        HasNeededNeuralPotentials = blnSuccess

    End Function

    ''' <summary>
    ''' Prepares the experiment column's statistics for a new pass. The message is cleared first,
    ''' and on failure the column's own message is prefixed.
    ''' </summary>
    Public Function InitializeStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean

        Dim blnSuccess As Boolean = True

        errorMessage = ""
        If Not m_ExperimentColumn Is Nothing Then
            If Not m_ExperimentColumn.InitializeStatistics(connection, errorMessage) Then
                blnSuccess = False
                errorMessage = "Column InitializeStatistics failed: " & errorMessage
            End If
        Else
            blnSuccess = False
            errorMessage = "Experiment column not avaiable."
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, "")
        InitializeStatistics = blnSuccess

    End Function

#End Region ' Training support

#Region "Calculation support"

    ''' <summary>
    ''' Unavailable is the fallback, which keeps FinalizeStatistics and UpdateCovariance from
    ''' treating a column without an experiment column as having statistics.
    ''' </summary>
    Public ReadOnly Property State As clsDPExperimentColumn.ColumnStateEnum
        Get
            If Not m_ExperimentColumn Is Nothing Then
                State = m_ExperimentColumn.State
            Else
                State = ColumnStateEnum.Unavailable
            End If
        End Get
    End Property

    ''' <summary>
    ''' Count of values held for the allocation set, which defaults to Training; returns 0 without
    ''' an experiment column.
    ''' </summary>
    Public ReadOnly Property Statistics_CountOfValues(
      Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_CountOfValues = m_ExperimentColumn.Statistics_CountOfValues(dataAllocationSet, connection)
            Else
                Statistics_CountOfValues = 0
            End If
        End Get
    End Property


    ''' <summary>
    ''' valueOnNotAvailable is passed to the experiment column, but without an experiment column the
    ''' result is 0 regardless of that argument.
    ''' </summary>
    Public ReadOnly Property Statistics_CrossCorrelation(otherColumnID As Integer,
                                              Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
                                              Optional connection As clsDPDatabaseConnectionWrapper = Nothing,
                                              Optional valueOnNotAvailable As Double = 0) As Double

        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_CrossCorrelation = m_ExperimentColumn.Statistics_CrossCorrelation(otherColumnID, dataAllocationSet, connection, valueOnNotAvailable)
            Else
                Statistics_CrossCorrelation = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns False without an experiment column, which is the same answer as a column whose
    ''' values include no negatives.
    ''' </summary>
    Public ReadOnly Property Statistics_HaveNegatives _
                    (Optional dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training,
                        Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_HaveNegatives = m_ExperimentColumn.Statistics_HaveNegatives(dataAllocationSet, connection)
            Else
                Statistics_HaveNegatives = False
            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns False without an experiment column, which is the same answer as a column whose
    ''' values include no zeros.
    ''' </summary>
    Public ReadOnly Property Statistics_HaveZeros _
                    (Optional dataAllocationSet As DataAllocationSetEnum = DataAllocationSetEnum.Training,
                        Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_HaveZeros = m_ExperimentColumn.Statistics_HaveZeros(dataAllocationSet, connection)
            Else
                Statistics_HaveZeros = False
            End If

        End Get
    End Property


    ''' <summary>
    ''' Returns 0 without an experiment column, so it cannot be told apart from a real maximum of 0.
    ''' </summary>
    Public ReadOnly Property Statistics_MaxValue(
      Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_MaxValue = m_ExperimentColumn.Statistics_MaxValue(dataAllocationSet, connection)
            Else
                Statistics_MaxValue = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Also supplies the other column's mean in UpdateCovariance; returns 0 without an experiment
    ''' column.
    ''' </summary>
    Public ReadOnly Property Statistics_Mean(
      Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Mean = m_ExperimentColumn.Statistics_Mean(dataAllocationSet, connection)
            Else
                Statistics_Mean = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Falls back to Double.MaxValue rather than 0, as Statistics_Percentile does, so a missing
    ''' column stands out from a real median.
    ''' </summary>
    Public ReadOnly Property Statistics_Median(
      Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Median = m_ExperimentColumn.Statistics_Median(dataAllocationSet, connection)
            Else
                Statistics_Median = Double.MaxValue
            End If
        End Get
    End Property

    Public ReadOnly Property Statistics_MinValue(
      Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_MinValue = m_ExperimentColumn.Statistics_MinValue(dataAllocationSet, connection)
            Else
                Statistics_MinValue = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Neural quality figures in this region fall back to -1 without an experiment column, except
    ''' the maximum absolute error, which falls back to 0.
    ''' </summary>
    Public ReadOnly Property Statistics_Neural_AreaUnderROCCurve(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_AreaUnderROCCurve = m_ExperimentColumn.Statistics_Neural_AreaUnderROCCurve(dataAllocationSet, connection)
            Else
                Statistics_Neural_AreaUnderROCCurve = -1
            End If

        End Get
    End Property

    Public ReadOnly Property Statistics_Neural_Correlation(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_Correlation = m_ExperimentColumn.Statistics_Neural_Correlation(dataAllocationSet, connection)
            Else
                Statistics_Neural_Correlation = -1
            End If

        End Get
    End Property

    ''' <summary>
    ''' The index selects one bucket of the error distribution on the experiment column; -1 is
    ''' returned without one.
    ''' </summary>
    Public ReadOnly Property Statistics_Neural_ErrorDistribution(dataAllocationSet As DataAllocationSetEnum, index As Integer, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_ErrorDistribution = m_ExperimentColumn.Statistics_Neural_ErrorDistribution(dataAllocationSet, index, connection)
            Else
                Statistics_Neural_ErrorDistribution = -1
            End If

        End Get
    End Property

    ''' <summary>
    ''' Unlike the other neural error figures, this one defaults to the Training set and falls back
    ''' to 0.
    ''' </summary>
    Public ReadOnly Property Statistics_Neural_MaximumAbsoluteError(
      Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_MaximumAbsoluteError = m_ExperimentColumn.Statistics_Neural_MaximumAbsoluteError(dataAllocationSet, connection)
            Else
                Statistics_Neural_MaximumAbsoluteError = 0
            End If
        End Get
    End Property

    Public ReadOnly Property Statistics_Neural_MeanAbsoluteError(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_MeanAbsoluteError = m_ExperimentColumn.Statistics_Neural_MeanAbsoluteError(dataAllocationSet, connection)
            Else
                Statistics_Neural_MeanAbsoluteError = -1
            End If

        End Get
    End Property

    Public ReadOnly Property Statistics_Neural_MeanSquaredError(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_MeanSquaredError = m_ExperimentColumn.Statistics_Neural_MeanSquaredError(dataAllocationSet, connection)
            Else
                Statistics_Neural_MeanSquaredError = -1
            End If

        End Get
    End Property

    Public ReadOnly Property Statistics_Neural_NormalizedMeanAbsoluteError(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_NormalizedMeanAbsoluteError = m_ExperimentColumn.Statistics_Neural_NormalizedMeanAbsoluteError(dataAllocationSet, connection)
            Else
                Statistics_Neural_NormalizedMeanAbsoluteError = -1
            End If

        End Get
    End Property

    Public ReadOnly Property Statistics_Neural_NormalizedRootMeanSquaredError(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_NormalizedRootMeanSquaredError = m_ExperimentColumn.Statistics_Neural_NormalizedRootMeanSquaredError(dataAllocationSet, connection)
            Else
                Statistics_Neural_NormalizedRootMeanSquaredError = -1
            End If

        End Get
    End Property

    Public ReadOnly Property Statistics_Neural_RootMeanSquaredError(dataAllocationSet As DataAllocationSetEnum, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        Get

            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Neural_RootMeanSquaredError = m_ExperimentColumn.Statistics_Neural_RootMeanSquaredError(dataAllocationSet, connection)
            Else
                Statistics_Neural_RootMeanSquaredError = -1
            End If

        End Get
    End Property

    ''' <summary>
    ''' Percentile is passed through unchanged; Double.MaxValue marks the missing-column case, as
    ''' for the median.
    ''' </summary>
    Public ReadOnly Property Statistics_Percentile(
      percentile As Double, Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_Percentile = m_ExperimentColumn.Statistics_Percentile(percentile, dataAllocationSet, connection)
            Else
                Statistics_Percentile = Double.MaxValue
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 without an experiment column, which matches a column whose values are all the
    ''' same.
    ''' </summary>
    Public ReadOnly Property Statistics_StandardDeviation(
      Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = DataAllocationSetEnum.Training,
      Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
        Get
            If Not m_ExperimentColumn Is Nothing Then
                Statistics_StandardDeviation = m_ExperimentColumn.Statistics_StandardDeviation(dataAllocationSet, connection)
            Else
                Statistics_StandardDeviation = 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Stores the desired column's spread and range on the experiment column for the given
    ''' allocation set. A missing experiment column counts as failure, and the outcome is passed to
    ''' General_GenerateFailMessage.
    ''' </summary>
    Public Function UpdateNeuralDesiredStatistics(stdev As Double, minValue As Double, maxValue As Double, dataAllocationSet As DataAllocationSetEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim blnSuccess As Boolean = True

        If Not m_ExperimentColumn Is Nothing Then
            blnSuccess = m_ExperimentColumn.UpdateNeuralDesiredStatistics(stdev, minValue, maxValue, dataAllocationSet, connection)
        Else
            blnSuccess = False
        End If

        General_GenerateFailMessage(blnSuccess, System.Reflection.MethodBase.GetCurrentMethod, "", "")
        Return blnSuccess
    End Function

#End Region ' Calculation support

End Class
