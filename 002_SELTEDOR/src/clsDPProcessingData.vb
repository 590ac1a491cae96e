' Gathers a task's input, desired and output columns into processing-column lists, binds each
' column to a shared data table, and walks those tables row by row to gather statistics, fill
' training arrays, or write generated outputs back to the database. A normal pass is OpenData,
' then repeated ReadInputData_OneRow and AdvanceCurrentRow calls (with SetCurrentOutputDataArray
' and WriteOutputData_OneRow when outputs are produced), then CloseData, which can also finalize
' column statistics. The column lists, m_DataTables, the current row and sequence counters, the
' past-end flag, the processing type and the data allocation are shared state that every stage
' reads and updates. Separately, RecallQuery builds an SQL SELECT over the same tables, and
' ScoreMultiplier rates the current input set from model and column scores.
Option Explicit On

Imports System.Reflection

''' <summary>
''' This class defines a processing data object, used to perform data-related processing.
''' </summary>
Friend Class clsDPProcessingData

#Region "Constants"

  ''' <summary>
  ''' GenerateOutputColumns adds the 1-based output number to this prefix to name the generated
  ''' float columns in the output table, giving "Output_1", "Output_2" and so on.
  ''' </summary>
  Public Const PREFIX_INTERNAL_DATA_COLUMN As String = "Output_"
  Public Const MULTIPLIER_NO_NEURAL_CONTRIBUTIONS As Double = 2.0
  ''' <summary>
  ''' GenerateOutputColumns cuts any display name longer than this limit minus 5 (123 characters) to
  ''' its first 120 characters plus "...". A 150-character name therefore becomes 123 characters,
  ''' which leaves room for a " #n" suffix when there are several outputs.
  ''' </summary>
  Public Const MAX_DISPLAY_NAME_LENGTH As Integer = 128

  ''' <summary>
  ''' When ScoreMultiplier is asked to rate only the best input, this value is the floor of the
  ''' result, so a best input score of 0.3 is raised to 0.5.
  ''' </summary>
  Public Const MINIMUM_WEIGHT_ONLY_BEST_INPUT As Double = 0.5
  ''' <summary>
  ''' ScoreMultiplier uses this value, or the 0.9 halving variant when forceTryInputs is set, as the
  ''' threshold in its condense and tiny-bonus terms.
  ''' </summary>
  Public Const INPUT_REMOVAL_REPLACEMENT_PERCENT As Double = 0.75
  Public Const INPUT_REMOVAL_REPLACEMENT_PERCENT_INPUTHALVING As Double = 0.9
  Public Const INPUT_ADDING_REPLACEMENT_PERCENT As Double = 0.25
  Public Const INPUT_EVOLUTION_REPLACEMENT_PERCENT As Double = 0.75
  ''' <summary>
  ''' This value scales the contribution-count jog in ScoreMultiplier. An average contribution count
  ''' of zero gives a factor of 1 + 0.75 = 1.75, and a count of twice the threshold or more is
  ''' clamped to 1 - 0.75 = 0.25.
  ''' </summary>
  Public Const INPUT_AVGCONTRIBUTIONCOUNT_MAXEFFECT_PERCENTAGE As Double = 0.75

#End Region 'Constants

#Region "Enums"

  ''' <summary>
  ''' Enumeration listing processing modes for the data.
  ''' </summary>
  ''' <remarks>NOTE: pdtProcessingTypeEnumString() depends upon the order of this
  ''' enumeration to support persistence.</remarks>
  Public Enum ProcessingTypeEnum
    ''' <summary>
    ''' Clear and CloseData return the object to Closed, and CloseData refuses to run while the
    ''' object is Closed. The position of each value is also its index into
    ''' ProcessingTypeEnumString.
    ''' </summary>
    Closed = 0
    ''' <summary>
    ''' PrescanData and ReadInputAndDesiredDataToArrays open data in this mode, and OpenData then
    ''' skips initializing output statistics.
    ''' </summary>
    PrescanInputsAndDesired
    ''' <summary>
    ''' OpenData opens tables for output generation both in this mode and in
    ''' GenerateFunctionOutputs, and ReadInputData_OneRow skips desired reads only in
    ''' GenerateFunctionOutputs.
    ''' </summary>
    GenerateOutputsAndCheckDesired
    GenerateFunctionOutputs
    ''' <summary>
    ''' In this mode ReadInputData_OneRow skips input columns and reads desired and output columns.
    ''' </summary>
    RecallDesiredAndOutputs
    ''' <summary>
    ''' In this mode, with a non-sequential allocation, rows are reached through the routing table
    ''' by sequence number, not by stepping each table with MoveNext.
    ''' </summary>
    RecallAllColumnsInDisplayOrder
  End Enum

  ''' <summary>
  ''' Enumeration listing the usage of a column.
  ''' </summary>
  Public Enum DataUsageTypeEnum
    ''' <summary>
    ''' These values index the second dimension of m_DataArray and DataUsageTypeEnumString.
    ''' AllocateDataArrays only iterates from Input to Desired, so no array is ever allocated for
    ''' TotalNeuralInputs.
    ''' </summary>
    Input
    Desired
    ''' <summary>
    ''' NumberOfColumnsWithUsageType returns 0 for this value.
    ''' </summary>
    TotalNeuralInputs
  End Enum

#End Region 'Enums

#Region "Structures"

  ''' <summary>
  ''' A row-major block of doubles, where cell (row, column) is stored at column + row *
  ''' m_NumberOfColumns. With 3 columns, row 2 column 1 sits at index 7. The state moves from Unset
  ''' to Allocated when the block is sized, and to Loaded once every cell has been written.
  ''' </summary>
  Public Structure DataArray

#Region "Enums"
    ''' <summary>
    ''' Enumeration listing processing modes for the data set
    ''' </summary>
    Public Enum DataArrayState
      ''' <summary>
      ''' Clear returns the block to this state.
      ''' </summary>
      Unset
      Allocated
      ''' <summary>
      ''' A block reaches this state when its value count equals rows times columns, or immediately
      ''' when Allocate is called with zero rows.
      ''' </summary>
      Loaded
    End Enum
#End Region 'Enums

#Region "Member Variables"

    ''' <summary>
    ''' The fields are public. FlatDataArrayForDataSetAndUsage hands out the buffer directly.
    ''' </summary>
    Public m_State As DataArrayState
    Public m_FlatDataArray() As Double
    ''' <summary>
    ''' The row and column cursor only drives SetNextValue. SetValueAtRowColumn moves it to the cell
    ''' after whichever cell it last wrote.
    ''' </summary>
    Public m_CurrentRow As Integer
    Public m_CurrentColumn As Integer
    Public m_NumberOfRows As Integer
    Public m_NumberOfColumns As Integer
    ''' <summary>
    ''' This counts successful writes, not distinct cells. The block is marked Loaded when the count
    ''' reaches rows * columns.
    ''' </summary>
    Public m_NumberOfValuesSet As Integer

#End Region 'Member Variables

#Region "Inquiry Functions"

    ''' <summary>
    ''' Sizes the buffer to rows * columns and resets the cursor and the written-value count, so
    ''' every allocation starts a fresh load. It always returns True.
    ''' </summary>
    Public Function Allocate(rows As Integer, columns As Integer, Optional ByVal clear As Boolean = False) As Boolean
      Dim success As Boolean

      success = True

      m_NumberOfColumns = columns
      m_NumberOfRows = rows
      ' With zero or negative rows, no buffer is made and the block is marked Loaded at once. An
      ' empty set therefore counts as fully loaded, and any later write is refused because the
      ' state is not Allocated.
      If rows > 0 Then
        ReDim m_FlatDataArray(columns * rows - 1)
        m_State = DataArrayState.Allocated

        ' Zeroing every cell matters because SetValueAtRowColumn's verifyZero mode treats any
        ' non-zero cell as already written. ReadInputAndDesiredDataToArrays passes clear as True
        ' for that reason.
        If clear Then
          Dim rowOffset As Integer
          Dim columnOffset As Integer
          For rowOffset = 0 To rows - 1
            For columnOffset = 0 To columns - 1
              m_FlatDataArray(columnOffset + rowOffset * m_NumberOfColumns) = 0.0
            Next columnOffset
          Next rowOffset
        End If
      Else
        m_State = DataArrayState.Loaded
      End If
      m_CurrentRow = 0
      m_CurrentColumn = 0
      m_NumberOfValuesSet = 0

      Allocate = success
    End Function

    ''' <summary>
    ''' Returns the block to Unset with a one-element buffer and zero dimensions. The written-value
    ''' count is reset by the next Allocate, not here.
    ''' </summary>
    Public Function Clear() As Boolean
      Dim success As Boolean

      success = True

      m_State = DataArrayState.Unset
      ReDim m_FlatDataArray(0)
      m_CurrentRow = 0
      m_CurrentColumn = 0
      m_NumberOfColumns = 0
      m_NumberOfRows = 0
      Clear = success
    End Function

    ''' <summary>
    ''' Writes at the cursor. Repeated calls therefore fill the block row by row, wrapping to column
    ''' 0 of the next row after the last column.
    ''' </summary>
    Public Function SetNextValue(value As Double) As Boolean
      SetNextValue = SetValueAtRowColumn(value, m_CurrentRow, m_CurrentColumn)
    End Function

    ''' <summary>
    ''' A write succeeds only while the block is Allocated and the row and column are below the
    ''' stored dimensions. With verifyZero set, a cell that already holds a non-zero value is
    ''' refused, which exposes two rows mapped to the same offset.
    ''' </summary>
    Public Function SetValueAtRowColumn(value As Double, row As Integer, column As Integer, Optional ByVal verifyZero As Boolean = False) As Boolean
      Dim success As Boolean

      success = True

      If m_State = DataArrayState.Allocated AndAlso row < m_NumberOfRows AndAlso column < m_NumberOfColumns Then
        If verifyZero AndAlso m_FlatDataArray(column + row * m_NumberOfColumns) <> 0.0 Then
          success = False
        Else
          m_FlatDataArray(column + row * m_NumberOfColumns) = value

          ' Advances the cursor past the written cell. With 3 columns, writing (1, 2) moves the
          ' cursor to (2, 0).
          m_CurrentColumn = column + 1
          If m_CurrentColumn = m_NumberOfColumns Then
            m_CurrentColumn = 0
            m_CurrentRow = row + 1
          End If
          m_NumberOfValuesSet += 1

          ' Once the last expected value is counted, the state becomes Loaded. Every later write
          ' then fails the Allocated test.
          If m_NumberOfValuesSet = m_NumberOfColumns * m_NumberOfRows Then
            m_State = DataArrayState.Loaded
          End If
        End If
      Else
        success = False
      End If

      SetValueAtRowColumn = success
    End Function

    ''' <summary>
    ''' Gives "Loaded", or a progress line such as "Set 5 values of 12 (3*4)".
    ''' ReadInputAndDesiredDataToArrays puts this text into its error message.
    ''' </summary>
    Public Function StateDescription() As String
      If m_State = DataArrayState.Loaded Then
        StateDescription = "Loaded"
      Else
        StateDescription = "Set " + m_NumberOfValuesSet.ToString + " values of " + (m_NumberOfColumns * m_NumberOfRows).ToString + " (" + m_NumberOfColumns.ToString + "*" + m_NumberOfRows.ToString + ")"
      End If
    End Function

#End Region 'Inquiry Functions

  End Structure

#End Region 'Structures

#Region "Class-Level Variables"

  ''' <summary>
  ''' Labels are looked up by DataUsageTypeEnum value, so the first three must stay in the enum's
  ''' order. ReadInputAndDesiredDataToArrays uses them in its not-loaded message.
  ''' </summary>
  Public Shared DataUsageTypeEnumString As String() = {"Input", "Desired", "Total Inputs", "Neural Output", "Active Output", "Unused"}
  ''' <summary>
  ''' Indexed by CInt(m_ProcessingType) in ReadInputData_OneRow's diagnostic, so the entries must
  ''' follow ProcessingTypeEnum's order.
  ''' </summary>
  Public Shared ProcessingTypeEnumString As String() = {"Closed", "Prescan", "GenerateOutputs", "FunctionOutputs", "RecallDesired", "RecallInDisplayOrder"}

  ''' <summary>
  ''' InitializeFromTask fills the three column lists. The list order fixes each column's 1-based
  ''' index in the CurrentXxxValue properties and its position in every value array built here.
  ''' </summary>
  Protected m_InputColumns As List(Of clsDPProcessingDataColumn)
  Protected m_DesiredColumns As List(Of clsDPProcessingDataColumn)
  Protected m_OutputColumns As List(Of clsDPProcessingDataColumn)
  ''' <summary>
  ''' Each distinct table and usage pair appears once in this list and is shared by every column
  ''' that reads it (see DataTableForTableID). RecallQuery uses the first entry as its FROM table.
  ''' </summary>
  Protected m_DataTables As List(Of clsDPProcessingDataTable)
  ''' <summary>
  ''' Decides which allocation set each row belongs to and how many rows each set has. It is Nothing
  ''' after Clear or when the task supplies none, and most members then return -1, 0 or SetAside.
  ''' </summary>
  Protected m_DataAllocation As clsDPDataAllocation

  Protected m_TotalExperimentRows As Long             'Total number of rows associated with the task
  ''' <summary>
  ''' Bounds the walk in AdvanceCurrentRow and is the row count reported for the All set.
  ''' </summary>
  Protected m_TotalProjectRows As Long
  ''' <summary>
  ''' This is 0 for project allocation and comes from the task for experiment allocation. It is
  ''' passed on to the allocation through SetTotalRows.
  ''' </summary>
  Protected m_FirstAvailableRow As Long
  Protected m_CurrentRowNumber As Long                'Current experimental row number associated with the current offset
  Protected m_CurrentRowSequenceNumber As Long        'Current sequence number for the current offset
  ''' <summary>
  ''' Set by OpenData when an input table is empty and by AdvanceCurrentRow at the end of data. Once
  ''' it is set, AdvanceCurrentRow and MoveToOffset stop moving tables and IsPastEndOfData reports
  ''' True, until OpenData or Clear resets it.
  ''' </summary>
  Protected m_HaveInputDataPastEndOfData As Boolean
  Protected m_InputDataPastEndOfDataReport As String
  Protected m_ProcessingType As ProcessingTypeEnum    'Operational mode of this processing data object
  ''' <summary>
  ''' A 2 by 3 grid of DataArray blocks indexed by (allocation set, usage type). The input and
  ''' desired training and cross-validation values are stored here.
  ''' </summary>
  Protected m_DataArray(1, 2) As DataArray            'The low level arrays, infrastructure used for training data
  Protected m_OutputDisplayName As String             'Display name to use for the output columns.
  Protected m_OutputTableName As String               'Name of the output data table 
  ''' <summary>
  ''' Set by the model constructor or by CreateModelForTask, and cleared by ReleaseResources.
  ''' RecallQuery, ExportDataToFile and several statistics and setter methods require it.
  ''' </summary>
  Protected m_Model As clsDPModel
  ''' <summary>
  ''' Selects which output columns of the task belong to this object, and keys model and experiment
  ''' column lookups.
  ''' </summary>
  Protected m_SubtaskNumber As Integer
  ''' <summary>
  ''' When True, DataAllocationSetForRow forces rows out of the training sets (see there).
  ''' </summary>
  Protected m_OverrideDataAllocationForLeaveNOut As Boolean

  ''' <summary>
  ''' True only after InitializeFromTask has expanded the inputs with their source tasks' inputs.
  ''' </summary>
  Protected m_InputSourceTreeLoaded As Boolean
  ''' <summary>
  ''' Holds the result of InitializeFromTask. Clear starts it at True.
  ''' </summary>
  Protected m_IsValid As Boolean
  ''' <summary>
  ''' False as soon as any input or desired column reports it is not available. Output columns do
  ''' not affect it.
  ''' </summary>
  Protected m_IsDataAvailable As Boolean

#End Region 'Class-Level Variables

#Region "Constructors and Destructors"

  ''' <summary>
  ''' Constructor method for this class.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    ' Clear leaves m_IsValid True, so an object built by this constructor reports itself valid
    ' even though it holds no columns.
    Clear()
  End Sub

  ''' <summary>
  ''' Overloaded constructor that builds from the task associated with the given model.
  ''' </summary>
  Public Sub New(model As clsDPModel, Optional ByVal includeSourceTree As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New()

    Clear()

    Dim task As clsDPTask

    ' When no task matches the model's TaskID, the object stays cleared and valid, and m_Model
    ' remains Nothing.
    task = Database_TaskForID(model.TaskID, connection)
    If Not task Is Nothing Then
      ' Builds for subtask 0 with output generation allowed.
      m_IsValid = InitializeFromTask(task, 0, True, includeSourceTree, connection)
      m_Model = model
      ' The task is released once its columns and allocation have been read into this object. The
      ' column objects and the allocation obtained from it are kept.
      task.ReleaseResources()
    End If
  End Sub

  ''' <summary>
  ''' Overloaded constructor that builds from the task associated with this processingdata
  ''' </summary>
  ''' <param name="task">clsDPTask for constructing the object.</param>
  Public Sub New(ByVal task As clsDPTask, Optional ByVal subtaskNumber As Integer = 0, Optional ByVal canGenerateOutputs As Boolean = True, Optional ByVal includeSourceTree As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New()

    Clear()

    ' The caller keeps ownership of the passed task. This constructor does not release it.
    m_IsValid = InitializeFromTask(task, subtaskNumber, canGenerateOutputs, includeSourceTree, connection)
  End Sub

#End Region

#Region "Class Management"

  ''' <summary>
  ''' Resets the object to an empty, valid, Closed state. New lists are created rather than emptied,
  ''' so lists handed out earlier through InputColumns, DesiredColumns or OutputColumns no longer
  ''' belong to this object.
  ''' </summary>
  Public Function Clear() As Boolean
    Dim success As Boolean
    Dim passIndex As Integer
    Dim typeIndex As Integer

    success = True

    m_IsValid = True
    m_IsDataAvailable = False

    m_InputColumns = New List(Of clsDPProcessingDataColumn)
    m_DesiredColumns = New List(Of clsDPProcessingDataColumn)
    m_OutputColumns = New List(Of clsDPProcessingDataColumn)
    m_DataTables = New List(Of clsDPProcessingDataTable)

    m_HaveInputDataPastEndOfData = False
    m_InputDataPastEndOfDataReport = ""

    m_DataAllocation = Nothing
    m_Model = Nothing
    m_SubtaskNumber = 0

    m_OutputTableName = ""
    m_OutputDisplayName = ""

    m_TotalExperimentRows = 0
    m_TotalProjectRows = 0

    m_ProcessingType = ProcessingTypeEnum.Closed
    m_InputSourceTreeLoaded = False
    m_OverrideDataAllocationForLeaveNOut = False

    ' Only the cells for allocation indexes 0 and 1 and usage indexes 0 and 1 (Input and Desired)
    ' are cleared here.
    For passIndex = 0 To 1
      For typeIndex = 0 To 1
        If Not m_DataArray(passIndex, typeIndex).Clear() Then
          success = False
        End If
      Next typeIndex
    Next passIndex

    Clear = success
  End Function

#End Region 'Class Management

#Region "Input Columns"

  ''' <summary>
  ''' Method for adding a new column to this processingData.
  ''' </summary>
  ''' <param name="taskColumn">clsDPTaskColumn to be copied.</param>
  ''' <returns>True if successful</returns>
  Public Function AddInputTable(taskColumn As clsDPTaskColumn, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    ' Forces the task column's usage to Input and appends the column if it is valid. A failed
    ' usage override makes the method return False but does not stop the column from being added.
    Dim success As Boolean
    Dim column As clsDPProcessingDataColumn

    success = True

    If Not taskColumn.OverrideUsage(clsDPTaskColumn.UsageTypeEnum.Input) Then
      success = False
    End If

    ' DataTableForTaskColumn reuses a table already registered for the same table ID where
    ' possible, so the new column shares that table's reading.
    column = New clsDPProcessingDataColumn(taskColumn, DataTableForTaskColumn(taskColumn, connection), connection)
    If column.IsValid(False, "") Then
      m_InputColumns.Add(column)
    Else
      success = False
    End If

    AddInputTable = success
  End Function

  ''' <summary>
  ''' Only the input list is emptied. Data tables created for those inputs stay in m_DataTables and
  ''' are still opened and joined.
  ''' </summary>
  Public Function ClearInputs() As Boolean
    Dim success As Boolean = True

    m_InputColumns.Clear()

    ClearInputs = success
  End Function

#End Region 'Input Columns

#Region "Management Functions"

  ''' <summary>
  ''' Uses the output table name taken from the task. That name is "" when the object was built with
  ''' canGenerateOutputs False.
  ''' </summary>
  Public Function ClearOutputTable(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    ClearOutputTable = g_DBAccess.ClearDatabaseTable(m_OutputTableName, "", False, connection)
  End Function

#End Region 'Management Functions

#Region "Object Initialization"

  ''' <summary>
  ''' Loads allocation, row counts and the three column lists from the task, then optionally expands
  ''' inputs with their source tasks' inputs. Later steps run even after an earlier check fails, so
  ''' a failed build can still hold partial columns. Failure messages are gathered, and the result
  ''' becomes m_IsValid.
  ''' </summary>
  Protected Overloads Function InitializeFromTask(task As clsDPTask, Optional ByVal subtaskNumber As Integer = 0, Optional ByVal canGenerateOutputs As Boolean = True, Optional ByVal includeSourceTree As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim columnMessage As String
    Dim column As clsDPProcessingDataColumn
    Dim newColumn As clsDPProcessingDataColumn
    Dim taskColumn As clsDPTaskColumn
    Dim inputColumn As clsDPTaskColumn
    Dim desiredColumn As clsDPTaskColumn
    Dim outputColumn As clsDPTaskColumn
    Dim inputIndex As Integer

    success = True
    message = ""

    'If task exists...
    If Not task Is Nothing Then

      'Save some static information...
      If canGenerateOutputs Then
        ' Names are taken only when outputs can be generated. Otherwise they stay "" from Clear,
        ' and GenerateOutputColumns and ClearOutputTable then work with an empty table name.
        m_OutputTableName = task.OutputTableName(subtaskNumber)
        m_OutputDisplayName = task.DisplayName()
      End If
      m_DataAllocation = task.DataAllocation(connection)

      'Load the generic information for a specific row...
      If m_DataAllocation Is Nothing Then
        success = False
        message = "No data allocation."
      Else
        m_TotalProjectRows = task.TotalProjectRows(connection)
        ' A task with zero or negative project rows is rejected, since every row walk is bounded
        ' by this count.
        If m_TotalProjectRows <= 0 Then
          success = False
          message = "No project rows."
        End If
      End If

      If success Then
        ' Project allocation covers all rows from row 0. Experiment allocation needs a positive
        ' experiment row count and a first row of 0 or more.
        If m_DataAllocation.UsageType = clsDPDataAllocation.UsageTypeEnum.ProjectAllocation Then
          m_TotalExperimentRows = 0
          m_FirstAvailableRow = 0
        Else
          m_TotalExperimentRows = task.TotalExperimentRows(connection)
          If m_TotalExperimentRows <= 0 Then
            success = False
            message = "No experiment rows for experiment allocation."
          End If
          ' The first row is fetched even when the experiment row count failed. If both checks
          ' fail, the message of the second check is kept.
          m_FirstAvailableRow = task.ExperimentDataFirstRow(connection)
          If m_FirstAvailableRow < 0 Then
            success = False
            message = "First available row unavailable for experiment allocation."
          End If
        End If
      End If

      ' The subtask number is stored even on failure, because the output column filter below uses
      ' it.
      m_SubtaskNumber = subtaskNumber
      If success Then
        'Set the subtask number for training
        If Not m_DataAllocation.SetSubtaskNumber(subtaskNumber) Then
          success = False
        ElseIf Not m_DataAllocation.SetTotalRows(m_TotalProjectRows, m_TotalExperimentRows, m_FirstAvailableRow) Then
          success = False
          message = "Set total rows failed."
        Else
          If Not m_DataAllocation.IsSequential Then
            If m_DataAllocation.UsageType = clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation Then
              If Not m_DataAllocation.SetRoutingTableInformation(CInt(task.ProjectID), CInt(task.ExperimentID)) Then
                success = False
                message = "Reload routing table failed."
              End If
            End If
          End If
        End If
      End If

      ' Columns are loaded whether or not the allocation steps succeeded. Availability starts True
      ' and drops to False on the first unavailable input or desired column.
      If task.Storage_LoadColumns(connection, False) Then
        m_IsDataAvailable = True

        'Generate the clsDPProcessingDataColumn list
        columnMessage = ""

        For Each inputColumn In task.InputColumns(connection)
          column = New clsDPProcessingDataColumn(inputColumn, DataTableForTaskColumn(inputColumn, connection), connection)
          If column.IsValid(False, columnMessage) Then
            m_InputColumns.Add(column)
            If Not column.IsAvailable Then m_IsDataAvailable = False
          Else
            success = False
            ' Column failures are joined with commas as "DisplayName: reason", after any earlier
            ' message.
            If message <> "" Then message += ","
            message += column.DisplayName + ": " + columnMessage
          End If
        Next inputColumn

        For Each desiredColumn In task.DesiredColumns(connection)
          column = New clsDPProcessingDataColumn(desiredColumn, DataTableForTaskColumn(desiredColumn, connection), connection)
          If column.IsValid(False, columnMessage) Then
            m_DesiredColumns.Add(column)
            If Not column.IsAvailable Then m_IsDataAvailable = False
          Else
            success = False
            If message <> "" Then message += ","
            message += column.DisplayName + ": " + columnMessage
          End If
        Next desiredColumn

        'NOTE: Task.OutputColumns() returns any columns that are marked to generate outputs from ANY subtask
        'we need to add the selected column to us here only if it is marked for output from THIS task/subtask
        For Each outputColumn In task.OutputColumnsFromAllSubtasks(connection)
          ' An output column from another subtask is skipped without any error.
          If outputColumn.SubtaskNumber = m_SubtaskNumber Then
            column = New clsDPProcessingDataColumn(outputColumn, DataTableForTaskColumn(outputColumn, connection), connection)
            If column.IsValid(False, columnMessage) Then
              m_OutputColumns.Add(column)
            Else
              success = False
              If message <> "" Then message += ","
              message += column.DisplayName + ": " + columnMessage
            End If
          End If
        Next outputColumn
      Else
        success = False
        message = "Load columns failed."
      End If

      If success Then
        ' Expansion runs only when everything above succeeded, and stops at the first column that
        ' fails. The loop reads m_InputColumns.Count again on every pass, so columns appended by
        ' InitializeFromTask_LoadInputsToColumn are expanded in turn, pulling in inputs of inputs.
        If includeSourceTree Then
          inputIndex = 0
          While (inputIndex < m_InputColumns.Count) AndAlso (success <> False)
            If Not InitializeFromTask_LoadInputsToColumn(m_InputColumns(inputIndex), connection) Then
              success = False
              message = "Could not load inputs to " + m_InputColumns(inputIndex).DisplayName + "."
            End If
            inputIndex += 1
          End While

          ' After sorting, the column type's own ordering decides each input's position, and so
          ' its index in every input value array.
          m_InputColumns.Sort()
          m_InputSourceTreeLoaded = True
        End If
      End If
    Else
      success = False
      message = "Task not available."
    End If

    General_GenerateFailMessage(success, "ProcessingData.InitializeFromTask", message)

    InitializeFromTask = success
  End Function

  ''' <summary>
  ''' When the column was produced by another task (SourceTaskID above 0), appends that task's input
  ''' columns that are not already present, matched by ExperimentColumnID. A column without a source
  ''' task returns True and adds nothing. A source task that cannot be found returns False.
  ''' </summary>
  Protected Function InitializeFromTask_LoadInputsToColumn(sourceColumn As clsDPProcessingDataColumn, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim sourceTask As clsDPTask
    Dim inputTaskColumn As clsDPTaskColumn
    Dim processingDataColumn As clsDPProcessingDataColumn
    Dim newColumn As clsDPProcessingDataColumn
    Dim haveMatch As Boolean

    success = True
    If sourceColumn.SourceTaskID() > 0 Then

      sourceTask = Database_TaskForID(sourceColumn.SourceTaskID(), connection)
      If Not sourceTask Is Nothing Then

        For Each inputTaskColumn In sourceTask.InputColumns()
          haveMatch = False
          ' A linear search of the current inputs keeps each experiment column from being added
          ' twice, even when it is reached through several source tasks.
          For Each processingDataColumn In m_InputColumns
            If inputTaskColumn.ExperimentColumnID() = processingDataColumn.ExperimentColumnID() Then
              haveMatch = True
              Exit For
            End If
          Next processingDataColumn

          If Not haveMatch Then
            newColumn = New clsDPProcessingDataColumn(inputTaskColumn, DataTableForTaskColumn(inputTaskColumn, connection), connection)
            ' An invalid source input makes the method return False, but the other source inputs
            ' are still checked and added.
            If newColumn.IsValid(False, "") Then
              m_InputColumns.Add(newColumn)
            Else
              success = False
            End If
          End If
        Next inputTaskColumn

        sourceTask.ReleaseResources()

      Else
        success = False
      End If
    End If

    InitializeFromTask_LoadInputsToColumn = success
  End Function

  ''' <summary>
  ''' Releases any resources that have been allocated by this object.
  ''' </summary>
  Public Function ReleaseResources(ByVal requestingObject As clsDPObject) As Boolean
    Dim success As Boolean
    Dim model As clsDPModel

    success = True

    Try
      ' When the requester is the model itself, m_Model is left set and the model is not released
      ' again.
      If Not m_Model Is Nothing Then
        If Not m_Model Is requestingObject Then
          'Get a local copy of the object
          model = m_Model
          'Clear the class level copy to prevent loops
          m_Model = Nothing
          'Release the resources on the object
          If Not model.ReleaseResources() Then
            success = False
          End If
        End If
      End If
    Catch ex As Exception
      success = False
    End Try

    ReleaseResources = success
  End Function

#End Region 'Object Initialization

#Region "Object Properties"

  ''' <summary>
  ''' True as soon as one input's current value is null. It is False when there are no inputs.
  ''' </summary>
  Public ReadOnly Property AnyCurrentInputValuesAreNull() As Boolean
    Get
      Dim column As clsDPProcessingDataColumn
      Dim value As Boolean

      value = False
      For Each column In m_InputColumns
        If column.CurrentValueIsNull Then
          value = True
          Exit For
        End If
      Next column

      AnyCurrentInputValuesAreNull = value
    End Get
  End Property

  ''' <summary>
  ''' This property and the five like it below (CrossValidationSet, TestingSet and TrainingSet
  ''' values) pass through to the data allocation and return -1 when there is none.
  ''' </summary>
  Public ReadOnly Property CrossValidationSetFirstRow() As Long
    Get
      If Not m_DataAllocation Is Nothing Then
        CrossValidationSetFirstRow = m_DataAllocation.CrossValidationSetFirstRow
      Else
        CrossValidationSetFirstRow = -1
      End If
    End Get
  End Property

  Public ReadOnly Property CrossValidationSetPercent() As Double
    Get
      If Not m_DataAllocation Is Nothing Then
        CrossValidationSetPercent = m_DataAllocation.CrossValidationSetPercent
      Else
        CrossValidationSetPercent = -1
      End If
    End Get
  End Property

  Public ReadOnly Property CrossValidationSetRows() As Long
    Get
      If Not m_DataAllocation Is Nothing Then
        CrossValidationSetRows = m_DataAllocation.CrossValidationSetRows
      Else
        CrossValidationSetRows = -1
      End If
    End Get
  End Property

  ''' <summary>
  ''' Compiles a list of all input column IDs from all processingDataColumns - used for 
  ''' determining if and how many inputs properly repeat.
  ''' </summary>
  Public ReadOnly Property CombinedInputColumnList() As List(Of Long)
    Get
      ' Each input's own experiment column ID is followed by the IDs of the columns feeding it,
      ' and duplicates are kept. For inputs A (fed by X and Y) and B (fed by X) the list is A, X,
      ' Y, B, X, which ScoreMultiplier counts as one repeat.
      Dim columnList As New List(Of Long)
      Dim processingDataColumn As clsDPProcessingDataColumn
      Dim inputColumn As clsDPInputColumn

      For Each processingDataColumn In m_InputColumns
        columnList.Add(processingDataColumn.ExperimentColumnID)
        For Each inputColumn In processingDataColumn.InputColumnList()
          columnList.Add(inputColumn.InputColumnID)
        Next inputColumn
      Next processingDataColumn

      CombinedInputColumnList = columnList
    End Get
  End Property

  ''' <summary>
  ''' Returns an array of current desired values
  ''' </summary>
  Public ReadOnly Property CurrentDesiredDataArray() As Double()
    Get
      Dim valueArray() As Double
      Dim column As clsDPProcessingDataColumn
      Dim columnIndex As Integer

      ' The array length follows NumberOfDesired and the positions follow m_DesiredColumns. With
      ' no desired columns, a zero-length array is returned.
      ReDim valueArray(NumberOfDesired - 1)
      columnIndex = 0
      For Each column In m_DesiredColumns
        valueArray(columnIndex) = column.CurrentValue
        columnIndex += 1
      Next column

      CurrentDesiredDataArray = valueArray
    End Get
  End Property

  ''' <summary>
  ''' As the default property, processingData(i) returns desired column i's current value. The index
  ''' is 1-based, and an index of 0 or beyond the count returns 0.
  ''' </summary>
  Default Public ReadOnly Property CurrentDesiredValue(index As Integer) As Double
    Get
      Dim column As clsDPProcessingDataColumn

      column = DesiredAtIndex(index)
      If Not column Is Nothing Then
        CurrentDesiredValue = column.CurrentValue
      Else
        'This really should not happen - we allocate and clear values in the
        'array when we allocate memory despite lack of general support for
        'running directly from this array
        CurrentDesiredValue = 0
      End If
    End Get
  End Property

  Public ReadOnly Property CurrentDesiredValueIsNull(index As Integer) As Boolean
    Get
      Dim column As clsDPProcessingDataColumn

      column = DesiredAtIndex(index)
      If Not column Is Nothing Then
        CurrentDesiredValueIsNull = column.CurrentValueIsNull
      Else
        ' A desired index that is out of range is reported as not null, which differs from
        ' CurrentInputValueIsNull.
        CurrentDesiredValueIsNull = False
      End If
    End Get
  End Property

  Public ReadOnly Property CurrentInputDataArray() As Double()
    Get
      Dim valueArray() As Double
      Dim column As clsDPProcessingDataColumn
      Dim columnIndex As Integer

      ' Positions follow m_InputColumns, so the order set by InitializeFromTask's sort is the
      ' order a consumer of this array sees.
      ReDim valueArray(NumberOfInputs - 1)
      columnIndex = 0
      For Each column In m_InputColumns
        valueArray(columnIndex) = column.CurrentValue
        columnIndex += 1
      Next column

      CurrentInputDataArray = valueArray
    End Get
  End Property

  ''' <summary>
  ''' The index is 1-based, so index 1 reads m_InputColumns(0).
  ''' </summary>
  Public ReadOnly Property CurrentInputValue(index As Integer) As Double
    Get
      Dim column As clsDPProcessingDataColumn

      column = InputAtIndex(index)
      If Not column Is Nothing Then
        CurrentInputValue = column.CurrentValue
      Else
        'This really should not happen - we allocate and clear values in the
        'array when we allocate memory despite lack of general support for
        'running directly from this array
        CurrentInputValue = 0
      End If
    End Get
  End Property

  Public ReadOnly Property CurrentInputValueIsNull(index As Integer) As Boolean
    Get
      Dim column As clsDPProcessingDataColumn

      column = InputAtIndex(index)
      If Not column Is Nothing Then
        CurrentInputValueIsNull = column.CurrentValueIsNull
      Else
        'Consider a non-existing column to be always null
        CurrentInputValueIsNull = True
      End If
    End Get
  End Property

  ''' <summary>
  ''' The index is 1-based. An output index out of range returns 0.
  ''' </summary>
  Public ReadOnly Property CurrentOutputValue(index As Integer) As Double
    Get
      Dim column As clsDPProcessingDataColumn

      column = OutputAtIndex(index)
      If Not column Is Nothing Then
        CurrentOutputValue = column.CurrentValue
      Else
        CurrentOutputValue = 0
      End If
    End Get
  End Property

  Public ReadOnly Property CurrentOutputValueIsNull(index As Integer) As Boolean
    Get
      Dim column As clsDPProcessingDataColumn

      column = OutputAtIndex(index)
      If Not column Is Nothing Then
        CurrentOutputValueIsNull = column.CurrentValueIsNull
      Else
        ' An output index out of range is reported as not null.
        CurrentOutputValueIsNull = False
      End If
    End Get
  End Property

  Public ReadOnly Property CurrentRowSequenceNumber() As Integer
    Get
      ' The Long counter is narrowed with CInt, which raises an overflow exception beyond the
      ' Integer range.
      CurrentRowSequenceNumber = CInt(m_CurrentRowSequenceNumber)
    End Get
  End Property

  ''' <summary>
  ''' Returns a fraction, not a percentage. Sequence 250 of 1000 project rows gives 0.25, and no
  ''' project rows gives 0.
  ''' </summary>
  Public ReadOnly Property CurrentRowPercent() As Double
    Get
      If NumberOfRows() > 0 Then
        CurrentRowPercent = m_CurrentRowSequenceNumber / NumberOfRows()
      Else
        CurrentRowPercent = 0.0#
      End If
    End Get
  End Property

  Public Function DataAllocationSetForCurrentRow(Optional ByRef offsetInSet As Long = 0, Optional ByVal overrideTrainingSetRows As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation.DataAllocationSetEnum
    ' Uses the sequence number, not m_CurrentRowNumber. In routed recall these two differ, because
    ' MoveToSequence maps the sequence to a source row.
    DataAllocationSetForCurrentRow = DataAllocationSetForRow(m_CurrentRowSequenceNumber, offsetInSet, overrideTrainingSetRows, connection)
  End Function

  ''' <summary>
  ''' The allocation chooses the set first. With the leave-N-out override, every row under project
  ''' allocation becomes SetAside. Under experiment allocation, SetAside rows stay SetAside and all
  ''' other rows become Testing. The offset is zeroed in both cases. Without an allocation, every
  ''' row is SetAside at offset 0.
  ''' </summary>
  Public Function DataAllocationSetForRow(rowNumber As Long, Optional ByRef offsetInSet As Long = 0, Optional ByVal overrideTrainingSetRows As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation.DataAllocationSetEnum
    If Not m_DataAllocation Is Nothing Then
      'STATIC: Use the data to determine the set for the current Row.
      DataAllocationSetForRow = m_DataAllocation.DataAllocationSetForRow(rowNumber, offsetInSet, overrideTrainingSetRows, False, connection)
      If m_OverrideDataAllocationForLeaveNOut Then
        If m_DataAllocation.UsageType = clsDPDataAllocation.UsageTypeEnum.ProjectAllocation Then
          DataAllocationSetForRow = clsDPDataAllocation.DataAllocationSetEnum.SetAside
        ElseIf DataAllocationSetForRow <> clsDPDataAllocation.DataAllocationSetEnum.SetAside Then
          DataAllocationSetForRow = clsDPDataAllocation.DataAllocationSetEnum.Testing
        End If
        offsetInSet = 0
      End If
    Else
      DataAllocationSetForRow = clsDPDataAllocation.DataAllocationSetEnum.SetAside
      offsetInSet = 0
    End If
  End Function

  ''' <summary>
  ''' The report is the text built by OpenData and AdvanceCurrentRow, such as "Prices empty".
  ''' PrescanData puts it into its "Missing Data:" message.
  ''' </summary>
  Public Function HaveInputDataPastEndOfData(Optional ByRef report As String = "") As Boolean
    HaveInputDataPastEndOfData = m_HaveInputDataPastEndOfData
    report = m_InputDataPastEndOfDataReport
  End Function

  ''' <summary>
  ''' Finds or creates the shared table for a table ID and column usage. An exact ID and usage match
  ''' is reused. An input or desired request may also take over an input-only, desired-only or
  ''' InputAndDesired_NoOffset table with the same ID, which is then switched to mixed usage. For
  ''' example, an input from table 7 creates an InputOnly table, and a later desired column from
  ''' table 7 makes that table mixed instead of opening a second reader.
  ''' </summary>
  Protected ReadOnly Property DataTableForTableID(dataTableID As Integer, usageType As clsDPTaskColumn.UsageTypeEnum, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDataTable
    Get
      Dim dataTable As clsDPProcessingDataTable
      Dim existingDataTable As clsDPProcessingDataTable
      Dim dataTableUsage As clsDPProcessingDataTable.DataUsageEnum

      dataTable = Nothing
      If Not m_DataTables Is Nothing Then
        'Determine what usage we are attempting to access
        dataTableUsage = clsDPProcessingDataTable.DataUsageEnum.InputOnly 'Init it because of compile warning.
        Select Case usageType
          Case clsDPTaskColumn.UsageTypeEnum.Desired
            dataTableUsage = clsDPProcessingDataTable.DataUsageEnum.DesiredOnly
          Case clsDPTaskColumn.UsageTypeEnum.Input
            dataTableUsage = clsDPProcessingDataTable.DataUsageEnum.InputOnly
          Case clsDPTaskColumn.UsageTypeEnum.Output
            dataTableUsage = clsDPProcessingDataTable.DataUsageEnum.OutputGeneration
        End Select

        'Look for an existing datatable
        For Each existingDataTable In m_DataTables
          If existingDataTable.ID = dataTableID Then
            If existingDataTable.DataUsage = dataTableUsage Then
              dataTable = existingDataTable
              Exit For
            Else
              ' An output-generation table with the same ID is never shared with input or desired
              ' columns, and an output request never takes over an input table. In those cases a
              ' new table is added.
              If dataTableUsage = clsDPProcessingDataTable.DataUsageEnum.DesiredOnly OrElse dataTableUsage = clsDPProcessingDataTable.DataUsageEnum.InputOnly Then
                If existingDataTable.DataUsage = clsDPProcessingDataTable.DataUsageEnum.DesiredOnly OrElse _
                   existingDataTable.DataUsage = clsDPProcessingDataTable.DataUsageEnum.InputAndDesired_NoOffset OrElse _
                   existingDataTable.DataUsage = clsDPProcessingDataTable.DataUsageEnum.InputOnly Then
                  dataTable = existingDataTable
                  existingDataTable.SetDataUsageToMixed()
                  Exit For
                End If
              End If
            End If
          End If
        Next existingDataTable

        'If none exists... make a new one
        If dataTable Is Nothing Then
          ' The table name is looked up in the database from the ID.
          dataTable = New clsDPProcessingDataTable(dataTableID, Database_ProjectDataTableNameForID(dataTableID, connection), dataTableUsage)
          m_DataTables.Add(dataTable)
        End If
      End If

      DataTableForTableID = dataTable
    End Get
  End Property

  ''' <summary>
  ''' Output tables are matched by name and by OutputGeneration usage, and a new one is created with
  ''' ID 0. Output tables are therefore told apart by name only.
  ''' </summary>
  Protected ReadOnly Property CreateOutputDataTableForTableName(tableName As String) As clsDPProcessingDataTable
    Get
      Dim dataTable As clsDPProcessingDataTable
      Dim existingDataTable As clsDPProcessingDataTable

      dataTable = Nothing
      If Not m_DataTables Is Nothing Then
        For Each existingDataTable In m_DataTables
          If existingDataTable.Name = tableName Then
            If existingDataTable.DataUsage = clsDPProcessingDataTable.DataUsageEnum.OutputGeneration Then
              dataTable = existingDataTable
              Exit For
            End If
          End If
        Next existingDataTable
        If dataTable Is Nothing Then
          dataTable = New clsDPProcessingDataTable(0, tableName, clsDPProcessingDataTable.DataUsageEnum.OutputGeneration)
          m_DataTables.Add(dataTable)
        End If
      End If

      CreateOutputDataTableForTableName = dataTable
    End Get
  End Property

  ''' <summary>
  ''' Any experiment column usage other than Desired is treated as Input when the shared table is
  ''' chosen.
  ''' </summary>
  Protected ReadOnly Property DataTableForExperimentColumn(experimentColumn As clsDPExperimentColumn, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDataTable
    Get
      Dim usageType As clsDPTaskColumn.UsageTypeEnum

      usageType = clsDPTaskColumn.UsageTypeEnum.Input
      If experimentColumn.UsageType = clsDPExperimentColumn.ColumnUsageTypeEnum.Desired Then
        usageType = clsDPTaskColumn.UsageTypeEnum.Desired
      End If

      DataTableForExperimentColumn = DataTableForTableID(CInt(experimentColumn.ProjectDataTableID), usageType, connection)
    End Get
  End Property

  Protected ReadOnly Property DataTableForTaskColumn(taskColumn As clsDPTaskColumn, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDataTable
    Get
      ' Passes the task column's own usage, so output task columns get OutputGeneration tables.
      DataTableForTaskColumn = DataTableForTableID(taskColumn.ProjectDataTableID(connection), taskColumn.Usage, connection)
    End Get
  End Property

  ''' <summary>
  ''' Uses 1-based indexing, so index 1 gives element 0. An index of 0, a negative index or one past
  ''' the count gives Nothing, which the calling properties turn into defaults.
  ''' </summary>
  Protected ReadOnly Property DesiredAtIndex(index As Integer) As clsDPProcessingDataColumn
    Get
      If index < 1 OrElse index > m_DesiredColumns.Count Then
        DesiredAtIndex = Nothing
      Else
        DesiredAtIndex = m_DesiredColumns(index - 1)
      End If
    End Get
  End Property

  ''' <summary>
  ''' Returns the list itself, so changes the caller makes affect this object. The same holds for
  ''' InputColumns and OutputColumns.
  ''' </summary>
  Public ReadOnly Property DesiredColumns() As List(Of clsDPProcessingDataColumn)
    Get
      DesiredColumns = m_DesiredColumns
    End Get
  End Property

  ''' <summary>
  ''' Returns the flat row-major buffer itself for the chosen set and usage. Cell (row, column) is
  ''' at column + row * number of columns, and later writes show through to the caller.
  ''' </summary>
  Public ReadOnly Property FlatDataArrayForDataSetAndUsage(dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum, dataUsage As clsDPProcessingData.DataUsageTypeEnum) As Double()
    Get
      Return m_DataArray(dataAllocationSet, dataUsage).m_FlatDataArray
    End Get
  End Property

  Public ReadOnly Property HasTrainingRange(dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum) As Integer
    Get
      ' Gives a non-zero value when the set has at least one row. NumberOfRows is called here
      ' without the cross-validation folding flag.
      Return (NumberOfRows(dataAllocationSet) > 0)
    End Get
  End Property

  Protected ReadOnly Property InputAtIndex(index As Integer) As clsDPProcessingDataColumn
    Get
      If index < 1 OrElse index > m_InputColumns.Count Then
        InputAtIndex = Nothing
      Else
        InputAtIndex = m_InputColumns(index - 1)
      End If
    End Get
  End Property

  Public ReadOnly Property InputColumns() As List(Of clsDPProcessingDataColumn)
    Get
      InputColumns = m_InputColumns
    End Get
  End Property

  ''' <summary>
  ''' Joins input display names with commas, for example "A,B,C". It is "" when there are no inputs.
  ''' </summary>
  Public ReadOnly Property InputDisplayName() As String
    Get
      Dim displayName As String
      Dim column As clsDPProcessingDataColumn

      displayName = ""
      For Each column In m_InputColumns
        If displayName <> "" Then displayName += ","
        displayName += column.DisplayName
      Next column

      InputDisplayName = displayName
    End Get
  End Property

  ''' <summary>
  ''' Starts at MultiPassStatisticsAvailable and keeps the lowest input state, so it relies on the
  ''' enum's numeric order. With no inputs the result is Unavailable.
  ''' </summary>
  Public ReadOnly Property InputMinimumState() As clsDPExperimentColumn.ColumnStateEnum
    Get
      Dim minimumState As clsDPExperimentColumn.ColumnStateEnum
      Dim inputColumn As clsDPProcessingDataColumn

      minimumState = clsDPExperimentColumn.ColumnStateEnum.MultiPassStatisticsAvailable
      If m_InputColumns.Count > 0 Then
        For Each inputColumn In m_InputColumns
          If inputColumn.State < minimumState Then
            minimumState = inputColumn.State
          End If
        Next inputColumn
      Else
        minimumState = clsDPExperimentColumn.ColumnStateEnum.Unavailable
      End If

      InputMinimumState = minimumState
    End Get
  End Property

  Public ReadOnly Property InputSourceTreeLoaded() As Boolean
    Get
      InputSourceTreeLoaded = m_InputSourceTreeLoaded
    End Get
  End Property

  ''' <summary>
  ''' Are there any columns in this processing data that aren't available?
  ''' </summary>
  Public ReadOnly Property IsDataAvailable() As Boolean
    Get
      IsDataAvailable = m_IsDataAvailable
    End Get
  End Property

  Public ReadOnly Property IsPastEndOfData(Optional ByVal inputsOnly As Boolean = True) As Boolean
    Get
      ' True when the past-end flag is already set, when m_DataTables is Nothing, or when any open
      ' table reports past end. Closed tables are ignored.
      Dim dataTable As clsDPProcessingDataTable

      IsPastEndOfData = False
      If Not m_DataTables Is Nothing Then
        If Not m_HaveInputDataPastEndOfData Then
          For Each dataTable In m_DataTables
            If dataTable.IsOpen Then
              If dataTable.IsPastEndOfData(inputsOnly) Then
                IsPastEndOfData = True
                Exit For
              End If
            End If
          Next dataTable
        Else
          IsPastEndOfData = True
        End If
      Else
        IsPastEndOfData = True
      End If
    End Get
  End Property

  Public ReadOnly Property IsValid() As Boolean
    Get
      IsValid = m_IsValid
    End Get
  End Property

  ''' <summary>
  ''' The deepest input processing depth, or 0 with no inputs. GenerateOutputColumns gives new
  ''' output columns this value plus one.
  ''' </summary>
  Public ReadOnly Property MaximumProcessingDepth() As Integer
    Get
      Dim processingDepth As Integer
      Dim column As clsDPProcessingDataColumn

      processingDepth = 0
      For Each column In m_InputColumns
        If column.ProcessingDepth > processingDepth Then
          processingDepth = column.ProcessingDepth
        End If
      Next column

      MaximumProcessingDepth = processingDepth
    End Get
  End Property

  Public ReadOnly Property NumberOfColumnsWithUsageType(usageType As DataUsageTypeEnum) As Integer
    Get
      Select Case usageType
        ' Only Input and Desired have columns to count, which limits AllocateDataArrays to those
        ' two usages.
        Case DataUsageTypeEnum.Input
          NumberOfColumnsWithUsageType = NumberOfInputs
        Case DataUsageTypeEnum.Desired
          NumberOfColumnsWithUsageType = NumberOfDesired
        Case Else
          NumberOfColumnsWithUsageType = 0
      End Select
    End Get
  End Property

  Public ReadOnly Property NumberOfDesired() As Integer
    Get
      NumberOfDesired = m_DesiredColumns.Count
    End Get
  End Property

  Public ReadOnly Property NumberOfInputs() As Integer
    Get
      NumberOfInputs = m_InputColumns.Count
    End Get
  End Property

  Public ReadOnly Property NumberOfOutputs() As Integer
    Get
      NumberOfOutputs = m_OutputColumns.Count
    End Get
  End Property

  ''' <summary>
  ''' The All set reports total project rows. Training with a positive override reports the
  ''' override. Other sets ask the allocation, and with trainingSetIncludesCrossVal the
  ''' cross-validation rows are folded into Training. For example, 700 training and 150
  ''' cross-validation rows become 850 training rows and 0 cross-validation rows.
  ''' </summary>
  Public ReadOnly Property NumberOfRows(Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All, _
                                        Optional ByVal prescanIfUnknown As Boolean = False, _
                                        Optional ByVal threadControllerForPrescan As clsDPThreadController = Nothing, _
                                        Optional ByVal connectionForPrescan As clsDPDatabaseConnectionWrapper = Nothing, _
                                        Optional ByVal trainingSetIncludesCrossVal As Boolean = False, _
                                        Optional ByVal overrideTrainingSetRows As Integer = 0) As Integer
    Get
      'STATIC DATA ALLOCATION: Training rows maybe overriden by DataAnalyzer, but otherwise conventional.
      If dataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.All Then
        NumberOfRows = CInt(m_TotalProjectRows)
      ElseIf (dataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Training) AndAlso (overrideTrainingSetRows > 0) Then
        NumberOfRows = overrideTrainingSetRows
      Else
        If Not m_DataAllocation Is Nothing Then
          NumberOfRows = CInt(m_DataAllocation.NumberOfRows(dataAllocationSet))
          If trainingSetIncludesCrossVal Then
            If dataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Training Then
              NumberOfRows = CInt(NumberOfRows + m_DataAllocation.NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.CrossVal))
            ElseIf dataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.CrossVal Then
              ' Cross-validation reports zero when it is folded in, so its rows are not counted
              ' twice when arrays are sized.
              NumberOfRows = 0
            End If
          End If
        Else
          'If there is no data allocation, then there is no data.
          NumberOfRows = 0
        End If
      End If
    End Get
  End Property

  Protected ReadOnly Property OutputAtIndex(index As Integer) As clsDPProcessingDataColumn
    Get
      If index < 1 OrElse index > m_OutputColumns.Count Then
        OutputAtIndex = Nothing
      Else
        OutputAtIndex = m_OutputColumns(index - 1)
      End If
    End Get
  End Property

  Public ReadOnly Property OutputColumns() As List(Of clsDPProcessingDataColumn)
    Get
      OutputColumns = m_OutputColumns
    End Get
  End Property

  ''' <summary>
  ''' Set by callers running leave-N-out. It only changes the set returned by
  ''' DataAllocationSetForRow.
  ''' </summary>
  Public Property OverrideDataAllocationForLeaveNOut() As Boolean
    Get
      OverrideDataAllocationForLeaveNOut = m_OverrideDataAllocationForLeaveNOut
    End Get
    Set(value As Boolean)
      m_OverrideDataAllocationForLeaveNOut = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the depth of processing based on the input columns
  ''' </summary>
  Public ReadOnly Property ProcessingDepth() As Integer
    Get
      Dim depth As Integer
      Dim column As clsDPProcessingDataColumn

      ' Computed the same way as MaximumProcessingDepth: the deepest input, or 0 with no inputs.
      depth = 0
      For Each column In m_InputColumns
        If column.ProcessingDepth > depth Then
          depth = column.ProcessingDepth
        End If
      Next column

      ProcessingDepth = depth
    End Get
  End Property

#Region "Recall Query"

  ''' <summary>
  ''' Builds one SELECT in this order: input, desired and output columns with optional adjusted
  ''' outputs and a classification CASE, then the FROM and joins over the data tables, an optional
  ''' routing join, a row-range WHERE and an ORDER BY. Unavailable columns are left out and named,
  ''' comma-separated, in missingDataReport. Any failure returns "".
  ''' </summary>
  Public Function RecallQuery(Optional ByVal dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All,
                              Optional ByVal includeInputs As Boolean = True,
                              Optional ByVal includeDesired As Boolean = True,
                              Optional ByVal includeOutputs As Boolean = True,
                              Optional ByVal includeAdjustedOutputs As Boolean = True,
                              Optional ByVal useDisplayName As Boolean = True,
                              Optional ByRef missingDataReport As String = "",
                              Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Dim success As Boolean
    Dim message As String
    Dim query As String
    Dim firstField As Boolean
    Dim displayName As String
    Dim successfulPreScan As Boolean
    Dim inputTable As clsDPProcessingDataTable
    Dim sourceTableName As String
    Dim primaryKeyName As String
    Dim desiredSourceTableName As String
    Dim inputColumn As clsDPProcessingDataColumn
    Dim desiredColumn As clsDPProcessingDataColumn
    Dim outputColumn As clsDPProcessingDataColumn
    Dim outputIndex As Integer
    Dim dataTable As clsDPProcessingDataTable
    Dim minRow As Integer
    Dim maxRow As Integer
    Dim exception As Exception
    Dim targetPrimaryKeyName As String
    Dim targetShortName As String
    Dim targetLongName As String
    Dim unaryEncoding As String
    Dim plusIndex As Integer
    Dim index As Integer
    Dim nestedIndex As Integer
    Dim unaryEncodingString As String
    Dim shortName As String
    Dim nextDataTable As clsDPProcessingDataTable

    success = True
    message = ""
    missingDataReport = ""
    query = ""

    Try
      'Start Query
      query = "SELECT "

      'Input columns query portion
      firstField = True
      ' firstField makes sure a comma comes before every column except the first one written,
      ' across all column groups.
      If (includeInputs) Then
        For Each inputColumn In m_InputColumns
          If inputColumn.IsAvailable Then
            displayName = ""
            If useDisplayName Then
              displayName = inputColumn.DisplayName
            End If
            If Not firstField Then
              query += ","
            Else
              firstField = False
            End If
            ' An empty display name is passed when aliases are not wanted.
            query += g_DBAccess.ConstructColumnNameForQuery(displayName, inputColumn.TableName, inputColumn.ColumnName)
          Else
            If missingDataReport <> "" Then
              missingDataReport = missingDataReport & ","
            End If
            missingDataReport = missingDataReport & inputColumn.DisplayName
          End If
        Next inputColumn
      End If

      'Add most desired columns.
      If (includeDesired) Then
        For Each desiredColumn In m_DesiredColumns
          If desiredColumn.IsAvailable Then
            displayName = ""
            If useDisplayName Then
              ' Desired aliases are prefixed with "Desired: " so they can be told apart from
              ' inputs with the same name.
              displayName = "Desired: " & desiredColumn.DisplayName
            End If
            If Not firstField Then
              query += ","
            Else
              firstField = False
            End If
            query += g_DBAccess.ConstructColumnNameForQuery(displayName, desiredColumn.TableName, desiredColumn.ColumnName)
          Else
            If missingDataReport <> "" Then
              missingDataReport = missingDataReport & ","
            End If
            missingDataReport = missingDataReport & desiredColumn.DisplayName
          End If
        Next desiredColumn
      End If

      'Computed column query Portion
      successfulPreScan = False
      desiredSourceTableName = ""
      If (includeOutputs) Then
        ' outputIndex is 1-based and also counts unavailable columns, so it stays aligned with the
        ' output's position in the list.
        outputIndex = 1
        For Each outputColumn In m_OutputColumns
          If outputColumn.IsAvailable Then
            displayName = ""
            If useDisplayName Then
              ' Outputs take the paired desired column's name only when the two lists are the same
              ' length. Otherwise they are numbered as "Output #n".
              If m_OutputColumns.Count = m_DesiredColumns.Count Then
                displayName = "Output: " + m_DesiredColumns(outputIndex - 1).DisplayName()
              Else
                displayName = "Output #" & outputIndex
              End If
            End If

            If Not firstField Then
              query += ","
            Else
              firstField = False
            End If

            'Add output column to recall
            query += g_DBAccess.ConstructColumnNameForQuery(displayName, outputColumn.TableName, outputColumn.ColumnName)

            'If there is source column reference information, then compose it into the SQL
            If (includeAdjustedOutputs) AndAlso (Not m_Model Is Nothing) AndAlso (m_Model.PredictionType <> clsDPProject.PredictionTypeEnum.Normal) AndAlso (m_OutputColumns.Count = m_DesiredColumns.Count) Then
              shortName = ""
              If Database_SourceColumnReferenceForDesiredColumn(m_Model.ProjectID, m_DesiredColumns.Item(outputIndex - 1).ColumnName(), desiredSourceTableName, shortName, Nothing, connection) Then
                query += ","

                ' A percent-change prediction is turned back into a value as (1 + output) *
                ' source, so 0.05 on a source of 200 gives 210. An absolute-change prediction is
                ' output + source, so 5 on 200 gives 205.
                If m_Model.PredictionType = clsDPProject.PredictionTypeEnum.PercentChangeInValue Then
                  'Convert from percent change, then including scale (*), back to original value
                  query += "(1 + " + g_DBAccess.ConstructColumnNameForQuery("", outputColumn.TableName, outputColumn.ColumnName) + ") * "
                Else
                  'Convert from absolute change to value
                  query += g_DBAccess.ConstructColumnNameForQuery("", outputColumn.TableName, outputColumn.ColumnName) + " + "
                End If

                If useDisplayName Then
                  displayName = "Output: Adjusted " + shortName
                Else
                  displayName = ""
                End If

                query += "[" + desiredSourceTableName + "].[" + shortName + "] AS [" + displayName + "]"
              Else
                ' The query keeps being built, but success is now False, so the text is thrown
                ' away and "" is returned at the end.
                success = False
                message = "Source Column Reference failed"
              End If
            End If
          Else
            If missingDataReport <> "" Then
              missingDataReport = missingDataReport & ","
            End If
            missingDataReport = missingDataReport & outputColumn.DisplayName
          End If
          outputIndex += 1
        Next outputColumn

        'If we calculate classification recall information.
        If (m_Model IsNot Nothing) AndAlso (m_Model.ProjectType = clsDPProject.ProjectTypeEnum.Classification) Then
          query += ","
          query += "(CASE" 'Begin CASE

          'Handle binary classification
          If m_OutputColumns.Count = 1 Then
            unaryEncoding = ""
            query += " WHEN (" & g_DBAccess.ConstructColumnNameForQuery("", m_OutputColumns.First().TableName, m_OutputColumns.First().ColumnName) & " >= " & g_DBAccess.DatabaseValue_Double(0.5) & ")"
            If (m_OutputColumns.Count = m_DesiredColumns.Count) Then
              ' The first label is the desired column's true-case encoding, or "Class #1" when
              ' there is none.
              unaryEncoding = m_DesiredColumns.First().UnaryEncodingSourceValue(True, connection)
            End If
            If (unaryEncoding = "") Then
              unaryEncoding = "Class #1"
            End If
            ' Single quotes in labels are doubled so each label stays one valid SQL string
            ' literal.
            query += " THEN '" & unaryEncoding.Replace("'", "''") & "'"

            unaryEncoding = ""
            If (m_OutputColumns.Count = m_DesiredColumns.Count) Then
              unaryEncoding = m_DesiredColumns.First().UnaryEncodingSourceValue(False, connection)
              ' The second label is the text after "|" in the other encoding, so "Yes|No" gives
              ' "No". A missing "|", or a "|" at position 0, falls back to "Class #2".
              plusIndex = unaryEncoding.IndexOf("|")
              If (plusIndex > 0) Then
                unaryEncoding = unaryEncoding.Substring(plusIndex + 1)
              Else
                unaryEncoding = ""
              End If
            End If
            If (unaryEncoding = "") Then
              unaryEncoding = "Class #2"
            End If
            query += " ELSE '" & unaryEncoding.Replace("'", "''") & "'"
          Else ' if more than one
            ' For several outputs, branch i requires output i to be at least every later output.
            ' Because the branches are tested in order, this picks the largest output, with ties
            ' going to the earlier column. With three outputs: WHEN (o1>=o2) AND (o1>=o3) THEN c1
            ' WHEN (o2>=o3) THEN c2 ELSE c3.
            For index = 0 To m_OutputColumns.Count - 2
              'Output requires at least three layers of nested CASE, thus we have an 'AND'
              For nestedIndex = index + 1 To m_OutputColumns.Count - 1
                If (nestedIndex = index + 1) Then
                  query += " WHEN ("
                Else
                  query += " AND ("
                End If

                query += g_DBAccess.ConstructColumnNameForQuery("", m_OutputColumns(index).TableName, m_OutputColumns(index).ColumnName)
                query += " >= "
                query += g_DBAccess.ConstructColumnNameForQuery("", m_OutputColumns(nestedIndex).TableName, m_OutputColumns(nestedIndex).ColumnName)
                query += ")" 'End WHEN parenthesis.
              Next

              query += " THEN '" & RecallQuery_EncodingValue(index).Replace("'", "''") & "'"
            Next

            query += " ELSE '" + RecallQuery_EncodingValue(m_OutputColumns.Count - 1).Replace("'", "''") + "'"
          End If

          'Handle our plain-English qualities.
          unaryEncodingString = ""
          ' The CASE column is aliased "Output: <base>" when every desired column has an encoding
          ' and all names, with "=encoding" removed, agree. For example, "Color=Red" and
          ' "Color=Blue" give "Output: Color". Any mismatch or missing encoding gives plain
          ' "Output". The loop reads the desired column at each output index, so a desired list
          ' shorter than the output list ends in the Catch.
          For index = 0 To m_OutputColumns.Count - 1
            If (m_DesiredColumns(index).UnaryEncodingSourceValue(True, Nothing) <> "") Then
              unaryEncoding = "=" & g_DBAccess.CleanObjectName(m_DesiredColumns(index).UnaryEncodingSourceValue(True, connection), True)
              shortName = "Output: " & m_DesiredColumns(index).DisplayName().Replace(unaryEncoding, "")
              If (unaryEncodingString = "") OrElse (unaryEncodingString = shortName) Then
                unaryEncodingString = shortName
              Else
                unaryEncodingString = "Output"
              End If
            Else
              unaryEncodingString = "Output"
            End If
          Next

          query += " END) AS '" + unaryEncodingString.Replace("'", "''") + "'" 'End CASE, wrap output column name.
        End If
      End If

      'Build the JOINs
      inputTable = Nothing
      ' The first data table becomes the FROM table. Every later table is inner-joined on equal
      ' ID, and output tables are skipped unless outputs are included.
      For Each dataTable In m_DataTables
        'Store the first one as the input table or output table.
        If (inputTable Is Nothing) Then
          inputTable = dataTable
          query += " FROM " + dataTable.TableName
        Else
          If (Not dataTable.IsForOutput) OrElse (includeOutputs) Then
            query += " INNER JOIN " + dataTable.TableName
            query += " ON " & g_DBAccess.ConstructColumnNameForQuery("", dataTable.TableName, "ID")
            query += " = " & g_DBAccess.ConstructColumnNameForQuery("", inputTable.TableName, "ID")
          End If
        End If

        'Record that we had already joined in our desired table.
        If (dataTable.TableName = desiredSourceTableName) Then
          ' The flag now means the desired source table is already joined, so it is not joined a
          ' second time below.
          successfulPreScan = True
        End If
      Next dataTable

      'Join in desired source table if applicable.
      If ((desiredSourceTableName <> "") AndAlso (Not successfulPreScan)) Then
        query += " INNER JOIN " + desiredSourceTableName
        query += " ON " & g_DBAccess.ConstructColumnNameForQuery("", desiredSourceTableName, "ID")
        query += " = " & g_DBAccess.ConstructColumnNameForQuery("", inputTable.TableName, "ID")
      End If

      'Now build the WHERE clause.
      primaryKeyName = inputTable.TableName
      ' Rows are filtered and sorted on the FROM table's ID by default. The routing join below
      ' switches this to TargetRow, so the range and the order follow the allocation's numbering.
      targetPrimaryKeyName = g_DBAccess.ConstructColumnNameForQuery("", inputTable.TableName, "ID")

      'If we need to check for multiple rows, join the routing tables.
      If (Not m_DataAllocation.IsSequential) Then
        ' With a non-sequential allocation, the routing table links each source row (the data
        ' table ID) to its target row.
        sourceTableName = m_DataAllocation.RoutingTableName(Nothing, True)
        If (sourceTableName <> "") Then
          query += " INNER JOIN " + sourceTableName
          query += " ON " & g_DBAccess.ConstructColumnNameForQuery("", sourceTableName, "SourceRow")
          query += " = " & g_DBAccess.ConstructColumnNameForQuery("", inputTable.TableName, "ID")

          targetPrimaryKeyName = g_DBAccess.ConstructColumnNameForQuery("", sourceTableName, "TargetRow")
        End If
      End If

      If (Not m_DataAllocation Is Nothing) Then
        minRow = CInt(m_DataAllocation.FirstRow(dataAllocationSet))
        maxRow = CInt(m_DataAllocation.LastRow(dataAllocationSet))

        ' The WHERE clause is added only when the first and last row differ. For training rows 0
        ' to 699 it reads "WHERE key >= 0 AND key <= 699". Equal bounds add no filter at all.
        If (minRow <> maxRow) Then
          query += " WHERE " + targetPrimaryKeyName + " >= " + minRow.ToString
          query += " AND " + targetPrimaryKeyName + " <= " + maxRow.ToString
        End If
      End If

      'Sort the data presentable.
      query += " ORDER BY " + targetPrimaryKeyName

    Catch ex As Exception
      success = False
      message = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod)
    End Try

    If Not success Then
      query = ""
      General_GenerateFailMessage(success, MethodBase.GetCurrentMethod, message)
    End If

    Return query
  End Function

  ''' <summary>
  ''' Gives the class label for a 0-based output index. It is the paired desired column's encoding
  ''' when the output and desired lists are the same length, otherwise "Class #n" with n = index +
  ''' 1. When another desired column shares the encoding, the column's display name is used, as
  ''' "Name=encoding" if another column also shares that display name.
  ''' </summary>
  Public Function RecallQuery_EncodingValue(outputIndex As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Dim encodingValue As String
    Dim displayNameFoundBefore As Boolean
    Dim displayNameFoundLater As Boolean
    Dim index As Integer

    'Pull the encoding value.
    encodingValue = ""
    If (m_OutputColumns.Count = m_DesiredColumns.Count) Then
      encodingValue = m_DesiredColumns(outputIndex).UnaryEncodingSourceValue(True, connection)
    End If
    If encodingValue = "" Then
      'Generic message we'll use for non-unary outputs.
      encodingValue = ("Class #" & (outputIndex + 1).ToString())
    Else
      'Determine if another encoding value for this output has this value.
      displayNameFoundBefore = False
      displayNameFoundLater = False
      ' Both flags check every other column, whatever its position.
      For index = 0 To m_OutputColumns.Count - 1
        If (index <> outputIndex) Then
          If encodingValue = m_DesiredColumns(index).UnaryEncodingSourceValue(True, connection) Then
            displayNameFoundBefore = True
          End If
          If m_DesiredColumns(outputIndex).DisplayName = m_DesiredColumns(index).DisplayName Then
            displayNameFoundLater = True
          End If
        End If
      Next

      If displayNameFoundBefore Then
        If displayNameFoundLater Then
          ' For example, two columns named "Side" with encodings "Left" and "Left" give
          ' "Side=Left", and columns "Color1" and "Color2" that both encode "Red" give "Color1"
          ' and "Color2".
          encodingValue = m_DesiredColumns(outputIndex).DisplayName + "=" + encodingValue
        Else
          encodingValue = m_DesiredColumns(outputIndex).DisplayName
        End If
      End If
    End If

    ' A desired column whose display name is empty still ends with the generic "Class #n" label.
    If encodingValue = "" Then
      'Generic message we'll use for non-unary outputs.
      encodingValue = ("Class #" & (outputIndex + 1).ToString())
    End If

    Return encodingValue
  End Function

#End Region

#End Region 'Object Properties

#Region "Database Load Functions"

  ''' <summary>
  ''' Moves to the next row in one of two ways. In routed display-order recall it increments the
  ''' sequence and repositions through the routing table. Otherwise it steps every open table with
  ''' MoveNext and bumps both counters. Either way, reaching total project rows sets the past-end
  ''' flag instead of failing.
  ''' </summary>
  Public Function AdvanceCurrentRow() As Boolean
    Dim success As Boolean
    Dim message As String
    Dim dataTable As clsDPProcessingDataTable

    success = True
    message = ""

    If m_ProcessingType = ProcessingTypeEnum.RecallAllColumnsInDisplayOrder AndAlso Not m_DataAllocation.IsSequential Then
      'If we are walking a random dataset, then we need to move to the next ROUTING record rather than
      'using a primary key.
      m_CurrentRowSequenceNumber += 1
      ' With 1000 project rows, the call that takes the sequence to 1000 sets the flag, so readers
      ' handle sequences 0 to 999.
      If m_CurrentRowSequenceNumber >= m_TotalProjectRows Then
        m_HaveInputDataPastEndOfData = True
        m_InputDataPastEndOfDataReport = "Total project rows reached."
      Else
        If Not MoveToSequence(CInt(m_CurrentRowSequenceNumber)) Then
          success = False
          message = "MoveToSequence failed."
        End If
      End If
    Else
      If Not m_DataTables Is Nothing Then
        ' Once past end, further calls leave the tables and counters as they are and still return
        ' True.
        If Not m_HaveInputDataPastEndOfData Then
          For Each dataTable In m_DataTables
            If dataTable.IsOpen Then
              ' Input tables already past end are only reported. Those that still have data are
              ' advanced and then checked again, so the final row is flagged at once.
              If dataTable.IsForInput Then
                If dataTable.IsPastEndOfData(True) Then
                  m_HaveInputDataPastEndOfData = True
                  ' The report names each table with its reason, for example "Prices after end".
                  If (m_InputDataPastEndOfDataReport <> "") Then m_InputDataPastEndOfDataReport += ","
                  m_InputDataPastEndOfDataReport += dataTable.Name + " after end"
                Else
                  If Not dataTable.MoveNext Then
                    success = False
                    message = "MoveNext failed for input table: " + dataTable.ReportString
                  Else
                    If dataTable.IsPastEndOfData(True) Then
                      m_HaveInputDataPastEndOfData = True
                      m_InputDataPastEndOfDataReport += dataTable.Name + " at end"
                    End If
                  End If
                End If
              Else
                ' Output tables are moved on too, so they stay aligned with the inputs.
                If Not dataTable.MoveNext Then
                  success = False
                  message = "MoveNext failed for output table: " + dataTable.ReportString
                End If
              End If
            End If
          Next dataTable

          If success Then
            ' The counters move only when every table moved, which keeps the sequence number
            ' matched to the table positions.
            m_CurrentRowNumber += 1
            m_CurrentRowSequenceNumber += 1

            If m_CurrentRowSequenceNumber >= m_TotalProjectRows Then
              m_HaveInputDataPastEndOfData = True
              m_InputDataPastEndOfDataReport = "Total project rows reached (sequential)."
            End If
          End If
        End If
      Else
        success = False
        message = "No data tables defined."
      End If
    End If

    General_GenerateFailMessage(success, "ProcessingData.AdvanceCurrentRow", message)

    AdvanceCurrentRow = success
  End Function

  ''' <summary>
  ''' For each allocation set from Training to CrossVal that has rows, sizes the Input and Desired
  ''' arrays to that set's row count by its column count. When cross-validation is folded into
  ''' training, the cross-validation arrays get zero rows and are therefore marked Loaded at once.
  ''' </summary>
  Public Function AllocateDataArrays(Optional ByVal clear As Boolean = False,
                                     Optional ByVal trainingSetIncludesCrossVal As Boolean = False,
                                     Optional ByVal overrideTrainingSetRows As Integer = 0) As Boolean
    Dim success As Boolean
    Dim dataAllocationIndex As clsDPDataAllocation.DataAllocationSetEnum
    Dim usageIndex As DataUsageTypeEnum

    success = True

    For dataAllocationIndex = clsDPDataAllocation.DataAllocationSetEnum.Training To clsDPDataAllocation.DataAllocationSetEnum.CrossVal
      If HasTrainingRange(dataAllocationIndex) Then
        If success Then
          For usageIndex = DataUsageTypeEnum.Input To DataUsageTypeEnum.Desired
            If (NumberOfColumnsWithUsageType(usageIndex) > 0) Then
              If Not m_DataArray(dataAllocationIndex, usageIndex).Allocate(NumberOfRows(dataAllocationIndex, False, Nothing, Nothing, trainingSetIncludesCrossVal, overrideTrainingSetRows), NumberOfColumnsWithUsageType(usageIndex), clear) Then
                success = False
                ' Exit For leaves only the usage loop. The success test above then stops
                ' allocation for the remaining sets.
                Exit For
              End If
            End If
          Next usageIndex
        End If
      End If
    Next dataAllocationIndex

    AllocateDataArrays = success
  End Function

  ''' <summary>
  ''' Closes every open table and marks the object Closed. When canFinalizeStatistics is set and
  ''' closing succeeded, it then finalizes column statistics. Calling it while already Closed fails
  ''' with "Data not open."
  ''' </summary>
  Public Function CloseData(Optional ByVal canFinalizeStatistics As Boolean = True, Optional ByVal includeOutputStatistics As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim dataTable As clsDPProcessingDataTable

    success = True
    message = ""

    If (m_ProcessingType = ProcessingTypeEnum.Closed) Then
      success = False
      message = "Data not open."
    Else
      If Not m_DataTables Is Nothing Then
        For Each dataTable In m_DataTables
          If dataTable.IsOpen Then
            If Not dataTable.Close() Then
              success = False
              message = "Could not close " + dataTable.ReportString + "."
            End If
          End If
        Next dataTable
      End If

      ' Closed is set even if a table failed to close, so a second call reports "Data not open."
      ' rather than closing again.
      m_ProcessingType = ProcessingTypeEnum.Closed

      If canFinalizeStatistics Then
        If success Then
          If (connection Is Nothing) AndAlso (Not m_DataTables Is Nothing) AndAlso (m_DataTables.Count > 0) Then
            ' connection is passed ByRef, so when the caller passed none, the caller's variable is
            ' set to the first table's connection.
            connection = m_DataTables(0).Connection
          End If
          If Not FinalizeStatistics(includeOutputStatistics, connection) Then
            success = False
            message = "Finalize statistics failed."
          End If
        End If
      End If
    End If

    General_GenerateFailMessage(success, "ProcessingData.CloseData", message)

    CloseData = success
  End Function

  Public Function CreateModelForTask(sourceTask As clsDPTask, modelType As clsDPModel.ModelTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String

    success = True
    message = ""

    ' An existing model for this task and subtask is reused. Otherwise a new one is created, and
    ' an ID of 0 or less means creation failed.
    m_Model = Database_ModelForTaskID(CInt(sourceTask.ID), m_SubtaskNumber, connection)
    If m_Model Is Nothing Then
      m_Model = New clsDPModel(sourceTask, modelType, m_SubtaskNumber, connection)
      If m_Model.ID <= 0 Then
        success = False
        message = "Could not create model."
      End If
    End If

    General_GenerateFailMessage(success, "ProcessingData.CreateModelForTask", message)

    CreateModelForTask = success
  End Function

  ''' <summary>
  ''' Builds the recall query from the model's own Data object, not from this instance, so m_Model
  ''' must be set. It then writes the result to a CSV file. An empty query, such as after any recall
  ''' failure, returns False without writing.
  ''' </summary>
  Public Function ExportDataToFile(dataSet As clsDPDataAllocation.DataAllocationSetEnum, filePath As String, Optional ByVal includeInputData As Boolean = True, Optional ByVal includeDesiredData As Boolean = False, Optional ByVal includeOutputData As Boolean = False, Optional ByVal includeAdjustedOutputData As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional convertBooleansToNumbers As Boolean = False) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim missingDataReportUnused As String
    Dim query As String
    Dim dataTable As DataTable

    success = True
    message = ""
    missingDataReportUnused = ""

    'Determined query that will recall data.
    query = m_Model.Data.RecallQuery(dataSet, includeInputs:=includeInputData,
                                     includeOutputs:=includeOutputData, includeAdjustedOutputs:=includeAdjustedOutputData, 
                                     includeDesired:=includeDesiredData, missingDataReport:=missingDataReportUnused)

    If (query <> "") Then
      'Pull a data table from our query.
      dataTable = g_DBAccess.GetDataTable(query, connection)

      If Not FileSystem_WriteDataTableToCSVFile(dataTable, filePath, message, convertBooleansToNumbers, True) Then
        success = False
      End If
    Else
      success = False
    End If

    ExportDataToFile = success
  End Function

  Public Function FinalizeModelStatistics(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim successfulFinalization As Boolean
    Dim outputStatisticsUpdated As Boolean

    success = True
    message = ""

    If (Not m_Model Is Nothing) Then
      'Don't include output statistics if we used default costs or if we did a simple leave-n-out.
      outputStatisticsUpdated = False
      ' Output statistics are treated as updated only under project allocation or when set-aside
      ' rows exist.
      If ((m_DataAllocation.UsageType = clsDPDataAllocation.UsageTypeEnum.ProjectAllocation) OrElse (m_DataAllocation.SetAsideSetRows > 0)) Then
        outputStatisticsUpdated = True
      End If

      ' The input and output lists are passed so the model can finalize its statistics from these
      ' columns.
      successfulFinalization = m_Model.FinalizeStatistics(m_InputColumns, m_OutputColumns, outputStatisticsUpdated, connection)
      If Not successfulFinalization Then
        message = "Model finalize failed."
        success = False
      End If
    Else
      message = "Model not available failed."
      success = False
    End If

    General_GenerateFailMessage(success, "ProcessingData.FinalizeModelStatistics", message)

    FinalizeModelStatistics = success
  End Function

  Public Function FinalizeStatistics(Optional ByVal includeOutputStatistics As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim column As clsDPProcessingDataColumn
    Dim inputColumn As clsDPProcessingDataColumn
    Dim desiredColumn As clsDPProcessingDataColumn
    Dim outputColumn As clsDPProcessingDataColumn

    success = True
    message = ""


    ' Every column is finalized even after an earlier one fails, so a single pass finalizes all
    ' the statistics it can.
    For Each inputColumn In m_InputColumns
      If Not inputColumn.FinalizeStatistics(connection, message, m_DataAllocation) Then
        message = "Input finalize failed: " & message
        success = False
      End If
    Next inputColumn

    For Each desiredColumn In m_DesiredColumns
      If Not desiredColumn.FinalizeStatistics(connection, message, m_DataAllocation) Then
        message = "Desired finalize failed: " & message
        success = False
      End If
    Next desiredColumn

    ' CloseData passes False here when called from ReadInputAndDesiredDataToArrays, so output
    ' statistics are not finalized on that path.
    If includeOutputStatistics Then
      For Each outputColumn In m_OutputColumns
        If Not outputColumn.FinalizeStatistics(connection, message, m_DataAllocation) Then
          message = "Output finalize failed: " & message
          success = False
        End If
      Next outputColumn
    End If


    General_GenerateFailMessage(success, "ProcessingData.FinalizeStatistics", message)

    FinalizeStatistics = success
  End Function

  ''' <summary>
  ''' Makes sure the output table has an int ID column with an index and float columns Output_1 to
  ''' Output_n. For each output it reuses or creates an experiment column and a task column and adds
  ''' a processing column for it. It returns True only if exactly numOutputs output columns exist at
  ''' the end, so having more outputs than requested also fails.
  ''' </summary>
  Public Function GenerateOutputColumns(numOutputs As Integer, taskID As Integer, experimentID As Integer, projectID As Integer, isNeuralOutput As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim outputColumnName As String
    Dim outputIndex As Integer
    Dim outputDataTable As clsDPProcessingDataTable
    Dim experimentDataTable As clsDPProjectDataTable
    Dim longName As String
    Dim shortName As String
    Dim experimentColumn As clsDPExperimentColumn
    Dim inputIndex As Integer
    Dim haveExperimentColumn As Boolean
    Dim haveOutputColumn As Boolean
    Dim outputColumn As clsDPProcessingDataColumn
    Dim taskColumn As clsDPTaskColumn
    Dim possibleUnaryInput As Integer
    Dim columnCreated As Boolean

    success = True
    message = ""

    If (numOutputs > 0) AndAlso (m_OutputColumns.Count < numOutputs) Then
      'Ensure that the ID index exists.
      columnCreated = False
      ' The ID column is how WriteOutputData_OneRow keys each output record, so it is created if
      ' it is missing.
      If (Not g_DBAccess.ColumnExists(m_OutputTableName, "ID", connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, 0, "", message, columnCreated, False, False)) Then
        success = False
      End If

      If (success) Then
        ' The verification call updates success directly. Its failure message replaces whatever
        ' message was there before.
        Database_VerifyIndexWithCheck(success, 1, m_OutputTableName, connection, message, "ID", "", "", "", "", "", "", "", "", "")
        If (Not success) Then message = "Could not create index on target table ID field."
      End If

      'Insure that the columns exist
      For outputIndex = 1 To numOutputs
        'Ensure that the column exists
        outputColumnName = PREFIX_INTERNAL_DATA_COLUMN + outputIndex.ToString
        columnCreated = False
        ' A failure to create one column does not stop the loop over the others.
        If Not g_DBAccess.ColumnExists(m_OutputTableName, outputColumnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, 0, "", message, columnCreated, False, False) Then
          success = False
        End If
      Next outputIndex

      'Check for untrained models by verifying that a connection to the
      'output column exists
      If success Then
        ' Registers the output table as generated data. Its ID is stored on any new experiment
        ' column.
        experimentDataTable = New clsDPProjectDataTable(projectID, experimentID, taskID, 0, m_OutputTableName,
                                                        clsDPProjectDataTable.UsageTypeEnum.GeneratedData, connection)
        outputDataTable = CreateOutputDataTableForTableName(m_OutputTableName)

        'If our input column is a unary input, preset it.
        possibleUnaryInput = 0
        ' With exactly one input, one output and no neural output, the input's improvement chain
        ' column ID is passed to new experiment columns. In every other case the value stays 0.
        If (m_InputColumns.Count = 1) AndAlso (numOutputs = 1) AndAlso (Not isNeuralOutput) Then
          possibleUnaryInput = m_InputColumns.First().ImprovementChainColumnID(True)
        End If

        For outputIndex = 1 To numOutputs
          outputColumnName = PREFIX_INTERNAL_DATA_COLUMN + outputIndex.ToString
          longName = m_OutputDisplayName
          If longName.Length > (MAX_DISPLAY_NAME_LENGTH - 5) Then
            longName = longName.Substring(0, 120) + "..."
          End If
          If numOutputs > 1 Then
            longName += " #" & outputIndex.ToString
          End If

          experimentColumn = Nothing
          If (experimentID > 0) Then
            haveExperimentColumn = False
            ' An existing experiment column is looked up by source task, subtask and output
            ' number, so running generation again reuses the same columns.
            experimentColumn = Database_ExperimentColumnForSourceTaskID(taskID, m_SubtaskNumber, outputIndex, connection)
            If experimentColumn Is Nothing Then
              ' A new column sits one processing depth below the deepest input and receives the
              ' combined input ID list, which is what ScoreMultiplier later checks for repeats.
              experimentColumn = New clsDPExperimentColumn(experimentID, CInt(experimentDataTable.ID), outputColumnName, longName, MaximumProcessingDepth() + 1, taskID, m_SubtaskNumber, CombinedInputColumnList, isNeuralOutput, possibleUnaryInput, connection)
            Else
              haveExperimentColumn = True
            End If

            'Ensure the processingDataOutput column is created
            haveOutputColumn = False
            For Each outputColumn In m_OutputColumns
              ' Outputs already in the list are matched by experiment column ID and not added
              ' again.
              If (outputColumn.ExperimentColumnID = experimentColumn.ID) Then
                haveOutputColumn = True
                Exit For
              End If
            Next outputColumn
            If Not haveOutputColumn Then
              taskColumn = Nothing
              If (haveExperimentColumn) Then
                taskColumn = Database_TaskColumnForOutputAtIndex(taskID, m_SubtaskNumber, outputIndex, connection)
                ' When an experiment column is reused, its existing task column must point at it.
                ' A mismatch stops the build.
                If (Not taskColumn Is Nothing) AndAlso (taskColumn.ExperimentColumnID <> experimentColumn.ID) Then
                  success = False
                  message = "Existing task column did not match reused experiment column."
                End If
              End If

              If (success) Then
                If taskColumn Is Nothing Then
                  taskColumn = New clsDPTaskColumn(taskID, experimentColumn, clsDPTaskColumn.UsageTypeEnum.Output, outputIndex, m_SubtaskNumber, False, connection)
                End If
                m_OutputColumns.Add(New clsDPProcessingDataColumn(taskColumn, outputDataTable, connection))
              End If
            End If
          Else
            ' A positive experiment ID is required, because experiment columns cannot be found or
            ' created without one.
            success = False
            message = "ExperimentID not set."
          End If
        Next outputIndex
      End If
    End If

    ' Also catches the case where more outputs were loaded from the task than are now requested.
    If success AndAlso (m_OutputColumns.Count <> numOutputs) Then
      success = False
      message = "Expected " + numOutputs.ToString() + " columns, got " + m_OutputColumns.Count.ToString()
    End If

    General_GenerateFailMessage(success, "ProcessingData.GenerateOutputColumns", message)

    GenerateOutputColumns = success
  End Function

  ''' <summary>
  ''' Follows FinalizeStatistics: each column is initialized even after a failure, and output
  ''' columns are included only when requested. OpenData leaves outputs out for prescans.
  ''' </summary>
  Public Function InitializeStatistics(Optional ByVal includeOutputStatistics As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim column As clsDPProcessingDataColumn
    Dim inputColumn As clsDPProcessingDataColumn
    Dim desiredColumn As clsDPProcessingDataColumn
    Dim outputColumn As clsDPProcessingDataColumn

    success = True
    message = ""

    For Each inputColumn In m_InputColumns
      If Not inputColumn.InitializeStatistics(connection, message) Then
        message = "Input initialize failed: " & message
        success = False
      End If
    Next inputColumn

    For Each desiredColumn In m_DesiredColumns
      If Not desiredColumn.InitializeStatistics(connection, message) Then
        message = "Desired initialize failed: " & message
        success = False
      End If
    Next desiredColumn

    If includeOutputStatistics Then
      For Each outputColumn In m_OutputColumns
        If Not outputColumn.InitializeStatistics(connection, message) Then
          message = "Output initialize failed: " & message
          success = False
        End If
      Next outputColumn
    End If


    General_GenerateFailMessage(success, "ProcessingData.InitializeStatistics", message)

    InitializeStatistics = success
  End Function

  ''' <summary>
  ''' Moves every open table to the given offset and records it as the current row number. The
  ''' sequence number is not changed. After past end, it moves nothing and returns True.
  ''' </summary>
  Public Function MoveToOffset(offset As Integer) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim dataTable As clsDPProcessingDataTable

    success = True
    message = ""

    If Not m_DataTables Is Nothing Then
      If Not m_HaveInputDataPastEndOfData Then
        For Each dataTable In m_DataTables
          If dataTable.IsOpen Then
            If Not dataTable.Move(offset, 1) Then
              success = False
              message = "Could not open " + dataTable.Name + " at offset " & offset & "."
            End If
          End If
        Next dataTable
        If success Then m_CurrentRowNumber = offset
      End If
    Else
      success = False
      message = "No data tables defined."
    End If

    General_GenerateFailMessage(success, "ProcessingData.MoveToOffset", message)

    MoveToOffset = success
  End Function

  ''' <summary>
  ''' In routed display-order recall, maps the sequence number to a source row through the routing
  ''' table. Otherwise the sequence number is used as the offset. A mapping of -1 fails. Failures
  ''' are reported under the label "MoveToRoutingOffset".
  ''' </summary>
  Public Function MoveToSequence(sequenceNumber As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim rowNumber As Integer

    success = True
    message = ""

    If Not m_DataAllocation Is Nothing Then
      rowNumber = sequenceNumber

      If m_ProcessingType = ProcessingTypeEnum.RecallAllColumnsInDisplayOrder AndAlso Not m_DataAllocation.IsSequential Then
        'If we are walking a random dataset, then we need to move to the next ROUTING record.
        rowNumber = CInt(m_DataAllocation.RoutingTableSourceRowForTargetRow(sequenceNumber, connection))
      End If

      If rowNumber > -1 Then
        If Not MoveToOffset(rowNumber) Then
          success = False
          message = "Could not move to offset #" & rowNumber & "."
        End If
      Else
        success = False
        message = "Offset could not be obtained for sequence #" & sequenceNumber & "."
      End If
    Else
      success = False
      message = "Data allocation not loaded."
    End If

    General_GenerateFailMessage(success, "ProcessingData.MoveToRoutingOffset", message)

    MoveToSequence = success
  End Function

  ''' <summary>
  ''' Resets the past-end state, opens every table that takes part in the processing type, resets
  ''' both row counters, reloads the routing table, positions routed recall at sequence 0, and
  ''' initializes statistics. On any failure it closes whatever it opened, without finalizing
  ''' statistics.
  ''' </summary>
  Public Function OpenData(processingType As ProcessingTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim dataTable As clsDPProcessingDataTable
    Dim forOutputGeneration As Boolean

    success = True
    message = ""

    'Set defaults.
    m_HaveInputDataPastEndOfData = False
    m_InputDataPastEndOfDataReport = ""

    If Not m_DataTables Is Nothing Then
      'Open input and desired data tables
      For Each dataTable In m_DataTables
        ' The table's default property decides whether it takes part in this processing type.
        If dataTable(processingType) Then
          forOutputGeneration = False
          If (processingType = ProcessingTypeEnum.GenerateFunctionOutputs OrElse processingType = ProcessingTypeEnum.GenerateOutputsAndCheckDesired) Then
            forOutputGeneration = True
          End If
          If dataTable.Open(forOutputGeneration, connection) Then
            ' An input table that is empty at open sets the past-end flag right away, with a
            ' report such as "Prices empty".
            If dataTable.IsForInput AndAlso dataTable.IsPastEndOfData(True) Then
              m_HaveInputDataPastEndOfData = True
              If (m_InputDataPastEndOfDataReport <> "") Then m_InputDataPastEndOfDataReport += ","
              m_InputDataPastEndOfDataReport += dataTable.Name + " empty"
            End If
          Else
            success = False
            message = "Could not open " & dataTable.ReportString & "."
            Exit For
          End If
        End If
      Next dataTable
    Else
      success = False
      message = "m_DataTables not set."
    End If

    'Reset the current row position
    m_CurrentRowNumber = 0
    m_CurrentRowSequenceNumber = 0

    If success Then
      m_ProcessingType = processingType
    End If

    'Reload routing table if required.
    If success Then
      ' The routing table is reloaded on every open. Routed display-order recall then positions
      ' itself at sequence 0 at once.
      If Not m_DataAllocation.Storage_LoadRoutingTable(connection, False) Then
        success = False
        message = "Could not load routing table."
      ElseIf processingType = ProcessingTypeEnum.RecallAllColumnsInDisplayOrder Then
        If Not m_DataAllocation.IsSequential Then
          If Not MoveToSequence(CInt(m_CurrentRowSequenceNumber), connection) Then
            success = False
            message = "Could not move to routing record."
          End If
        End If
      End If
    End If

    'Initialize the statistics engine
    If success Then
      ' A prescan has no outputs to measure, so output statistics are initialized only in the
      ' other modes.
      If Not InitializeStatistics(Not (processingType = ProcessingTypeEnum.PrescanInputsAndDesired), connection) Then
        success = False
        message = "InitializeStatistics failed."
      End If
    End If

    'Close the data if we failed to keep source data open.
    If Not success Then
      ' The type is set before CloseData because CloseData refuses to run while the object is
      ' Closed.
      m_ProcessingType = processingType
      CloseData(False, True, Nothing)
    End If

    General_GenerateFailMessage(success, "ProcessingData.OpenData", message)

    OpenData = success
  End Function

  ''' <summary>
  ''' Opens data in prescan mode and reads every row, with AdvanceCurrentRow after each, until the
  ''' data runs out, a step fails or a stop is requested. It then closes the data, and statistics
  ''' are finalized only when the scan finished without failure or stop.
  ''' </summary>
  Public Function PrescanData(threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim moreData As Boolean
    Dim rowOffset As Integer
    Dim exception As Exception

    success = True
    message = ""

    Try
      If OpenData(ProcessingTypeEnum.PrescanInputsAndDesired, connection) Then
        Try
          'No output filenames are allocated in a prescan because we are never writing the data
          'out (recall).
          If Not HaveInputDataPastEndOfData(message) Then
            'Step through all of the data...
            rowOffset = 0
            ' A True from threadController.StopRequested(False) stops the loop, and the check after the loop
            ' reports it as failure.
            While Not HaveInputDataPastEndOfData() AndAlso success AndAlso Not threadController.StopRequested(False)
              ' rowOffset counts rows from 1 and is used only in failure messages.
              rowOffset += 1

              'Load the input data
              If ReadInputData_OneRow(connection) Then
                'Advance to the next row if there is more input data
                If Not AdvanceCurrentRow() Then
                  success = False
                  message = "Could not advance from row #" + CStr(rowOffset)
                End If
              Else
                success = False
                message = "Could not read row #" + CStr(rowOffset)
              End If
            End While
            ' A stop request makes the scan return False even though no step failed.
            If threadController.StopRequested(False) Then
              success = False
              message = "Thread stopped."
            End If
          Else
            success = False
            message = "Missing Data: " + message
          End If
        Catch exception
          success = False
          message = clsDPMessage.GenerateExceptionMessageText(exception, MethodBase.GetCurrentMethod, "processing")
        Finally
          ' Statistics are finalized only for a complete scan, so a stopped scan leaves them
          ' unfinalized.
          If Not CloseData((success AndAlso Not threadController.StopRequested(False)), True, connection) Then
            success = False
            message = "Could not close data."
          End If
        End Try
      Else
        success = False
        message = "Could not open data."
      End If
    Catch exception
      success = False
      message = clsDPMessage.GenerateExceptionMessageText(exception, MethodBase.GetCurrentMethod, "open")
    End Try

    ' AndAlso binds tighter than OrElse, so a stop request is passed on as a success flag while
    ' the method still returns False.
    General_GenerateFailMessage(success OrElse Not threadController Is Nothing AndAlso threadController.StopRequested(False), "ProcessingData.PrescanData", message)

    PrescanData = success
  End Function

  ''' <summary>
  ''' Returns the proper score multipler based on the current spread of inputs.  It will assume reasonable scaling on all inputs.
  ''' </summary>
  Public Function ScoreMultiplier(ByRef debugString As String, forModel As Boolean, modelPartialIndex As Integer, sourceTaskModel As clsDPModel, Optional ByVal evolutionType As clsDPTask.EvolutionTypeEnum = clsDPTask.EvolutionTypeEnum.None, Optional ByVal evolutionWeight As Double = 0.0, Optional ByVal contributionCountThreshold As Double = 0.0, Optional ByVal forceTryInputs As Boolean = False, Optional ByVal sampleBasedPercentageGain As Double = 0.0, Optional ByVal allowJogPenalty As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Dim multiplier As Double
    Dim value As Double
    Dim previousValue As Double
    Dim previousMultiplier As String
    Dim valSum, probabilitySum As Double
    Dim inThresh As Double
    Dim greatestContributionCount As Integer
    Dim startCounting As Boolean
    Dim avgContributionCount As Integer
    Dim jogAdd As Double

    multiplier = 0.0#

    If NumberOfInputs > 0 Then
      If forModel AndAlso (Not sourceTaskModel Is Nothing) Then
        'Use model scoring.
        value = sourceTaskModel.ExperimentScore / 100.0#

        ' The model score is stored as a percentage, so an ExperimentScore of 80 becomes 0.8.
        multiplier = value
        debugString = "MS" & (value * 100.0).ToString("F1")

        'If sample-based and we're gaining... then pull percent of the rest of the range from the previous score.
        If (evolutionType = clsDPTask.EvolutionTypeEnum.SampleBased) AndAlso (sampleBasedPercentageGain > 0) Then
          'Grab sampleBasedPercentageGain towards the 100% mark.
          multiplier += ((1.0 - value) * sampleBasedPercentageGain)
          debugString += "+" + (sampleBasedPercentageGain * 100.0).ToString("F1") + "%*" + ((1.0 - value) * 100.0).ToString("F1")
        Else
          'Otherwise, we're using standard evolution rules.
          'Add bonus for all processing done (except when deleting).

          'We're going to add up in reserve/run/add.
          Dim inputCalcModify As Double = 0.0
          Dim inputCalcAdd As Double = 0.0
          Dim inputCalcSubtract As Double = 0.0
          Dim reserveProcessingCount As Integer = 0
          Dim runProcessingCount As Integer = 0
          Dim runProcessingMaxContributionAmount As Double = 0.0
          Dim runProcessingMaxValue As Double = 0.0
          Dim newValue2 As Double = 0.0
          Dim tempValue As Double = 0.0
          Dim tempString As String = ""
          Dim condenseAmount As Double = 0.0

          ' Each model input is weighted by sensitivity times column score. The total of all
          ' weights is the old value. Weights of model inputs also present here count as kept, and
          ' the rest are counted as dropped.
          For Each modelInput As clsDPModelInput In sourceTaskModel.Inputs(connection)
            tempValue = modelInput.AveragePercentSensitivity * modelInput.ExperimentColumnScore("", 0, 0, connection)
            inputCalcSubtract += tempValue

            Dim modifyInput As Boolean
            modifyInput = False
            For Each processingColumn As clsDPProcessingDataColumn In m_InputColumns
              If (modelInput.ExperimentColumnID = processingColumn.ExperimentColumnID) Then
                modifyInput = True
                Exit For
              End If
            Next
            If modifyInput Then
              reserveProcessingCount += 1

              inputCalcModify += tempValue
              ' The sum of kept inputs' sensitivities, S, is used by the condense terms below.
              runProcessingMaxContributionAmount += modelInput.AveragePercentSensitivity()
              If modelInput.ExperimentColumnScore("", 0, 0, connection) > runProcessingMaxValue Then
                runProcessingMaxValue = modelInput.ExperimentColumnScore("", 0, 0, connection)
              End If
            Else
              runProcessingCount += 1
              inputCalcAdd += tempValue
            End If
          Next modelInput
          newValue2 = inputCalcModify

          'Check for condensing jog
          tempString += inputCalcModify.ToString("F1")
          ' Condensing applies when some model inputs are dropped, the kept ones have sensitivity,
          ' and no new inputs are added. The amount is kept / S * (1 - S) * threshold, so kept 30,
          ' S 0.6 and threshold 0.75 give 30 / 0.6 * 0.4 * 0.75 = 15.
          If (runProcessingCount > 0) AndAlso (runProcessingMaxContributionAmount > 0) AndAlso (m_InputColumns.Count <= reserveProcessingCount) Then
            inThresh = INPUT_REMOVAL_REPLACEMENT_PERCENT
            If forceTryInputs Then
              inThresh = INPUT_REMOVAL_REPLACEMENT_PERCENT_INPUTHALVING
            End If
            condenseAmount = inputCalcModify / runProcessingMaxContributionAmount * (1.0 - runProcessingMaxContributionAmount) * inThresh
            newValue2 += condenseAmount
            tempString += "+Condense(" + condenseAmount.ToString("F1") + ")"

            'Check for tiny-bonus.
            If runProcessingMaxContributionAmount > inThresh Then
              ' When S is above the threshold, for example S 0.8 with threshold 0.75 and kept 30,
              ' a further 30 * 0.05 = 1.5 is added.
              condenseAmount = inputCalcModify * (runProcessingMaxContributionAmount - inThresh)
              newValue2 += condenseAmount
              tempString += "+TinyBonus(" + condenseAmount.ToString("F1") + ")"
            End If
          End If

          'Check whether there are any new adds.
          If (m_InputColumns.Count > reserveProcessingCount) Then
            'Check for dilution.
            If (runProcessingCount = 0) Then
              ' When nothing is dropped but new inputs appear, the kept weight is diluted by the
              ' new inputs' share. Keeping 3 of 4 inputs with kept weight 40 subtracts (1 - 3/4) *
              ' 40 = 10.
              condenseAmount = (1.0 - (reserveProcessingCount / CDbl(m_InputColumns.Count))) * inputCalcModify
              newValue2 -= condenseAmount
              tempString += "-Dilute(" + condenseAmount.ToString("F1") + ")"
            End If

            'For each processing that isn't being modified.
            'Try to add back in newly read inputs.
            For Each processingColumn As clsDPProcessingDataColumn In m_InputColumns
              ' Each input not used by the model adds (1 / input count) times its own score as a
              ' percentage times (1 - its highest correlation with another input). Four inputs, a
              ' score of 0.6 and a correlation of 0.5 give 0.25 * 60 * 0.5 = 7.5.
              Dim hasInput As Boolean

              hasInput = False
              For Each modelInput As clsDPModelInput In sourceTaskModel.Inputs(connection)
                If (modelInput.ExperimentColumnID = processingColumn.ExperimentColumnID) Then
                  hasInput = True
                  Exit For
                End If
              Next

              If Not hasInput Then
                'If it doesn't correlate to any inputs, then add for testing now.
                Dim correlationChange As Double
                Dim maxCC As Double
                Dim thisCC As Double

                maxCC = 0

                For Each otherProcessingColumn As clsDPProcessingDataColumn In m_InputColumns
                  If processingColumn Is otherProcessingColumn Then Continue For 'No self-correlation.

                  thisCC = processingColumn.Statistics_CrossCorrelation(CInt(otherProcessingColumn.ExperimentColumnID), clsDPDataAllocation.DataAllocationSetEnum.Training, connection, 0.0)
                  ' maxCC starts at 0, so only positive correlations lower the added amount.
                  If thisCC > maxCC Then
                    maxCC = thisCC
                  End If
                Next

                'Decrease correlationChange by current correlation.
                correlationChange = 1.0 - Math.Abs(maxCC)

                'Apply the change.
                tempValue = (1.0 / m_InputColumns.Count) * (processingColumn.ScoreMultiplier("", 0, 0, Nothing, forModel) * 100.0) * correlationChange
                newValue2 += tempValue
                tempString += "+Add(" + tempValue.ToString("F1")
                If (correlationChange < 1.0) Then
                  tempString += "*CC(" + (correlationChange * 100.0).ToString("F1") + "%)"
                End If
                tempString += ")"
              End If
            Next
          End If

          'Include evolution modifiers.
          'Dilute one input (new, add).
          If (evolutionType = clsDPTask.EvolutionTypeEnum.Parameters) OrElse (evolutionType = clsDPTask.EvolutionTypeEnum.Topology) Then
            ' Parameter and topology evolution take one input's share of the kept weight away and
            ' add it back scaled by evolutionWeight. Four inputs, kept weight 40 and weight 0.5
            ' give -10 + 5.
            value = 1.0 / m_InputColumns.Count * inputCalcModify
            newValue2 -= value
            tempString += "-Dilute(" + value.ToString("F1") + ")"

            value = 1.0 / m_InputColumns.Count * inputCalcModify * evolutionWeight
            newValue2 += value
            tempString += "-Adjust(" + value.ToString("F1") + ")"

          End If

          'Use calculation where we are considering adds as reserve.
          value = newValue2 / inputCalcSubtract

          ' The model score is scaled by new weight over old weight, so 0.8 * (36 / 40) = 0.72.
          multiplier = multiplier * value
          debugString += "*" + (value * 100.0).ToString("F1") + "% = New(" + tempString + "=" + newValue2.ToString("F1") + ")/Old(" + inputCalcSubtract.ToString("F1") + ")"
        End If
      End If

      'Handle 
      ' - basic multipliers 
      ' - model multipliers missing some data.
      'Allow fallback if model requests a model score but we weren't able to even score the model.
      'Add in handling of neural input checking for projects with multiple subtasks
      If multiplier = 0.0 Then
        Dim inputScores() As Double
        Dim inputScoreIndex As Integer

        inputScoreIndex = 0
        ReDim inputScores(m_InputColumns.Count - 1)
        For Each inputColumn As clsDPProcessingDataColumn In m_InputColumns
          Dim scoreStatement As String = ""

          'If InputColumn is in tasks desired Columns
          Dim processingDataColumnID As Integer = 0         'Default 0, column can be manually copied.

          'Find match, zero if N/A.
          If (modelPartialIndex > 0) AndAlso (m_DesiredColumns IsNot Nothing) AndAlso (m_DesiredColumns.Count = 1) Then
            processingDataColumnID = CInt(m_DesiredColumns(0).ExperimentColumnID)
          End If

          inputScores(inputScoreIndex) = inputColumn.ScoreMultiplier(scoreStatement, modelPartialIndex, processingDataColumnID, connection, False)
          inputScoreIndex += 1
        Next inputColumn

        ' A single input's score is used directly, and its F3 text becomes the debug string.
        If (NumberOfInputs = 1) Then
          'Unary input, multiplier based on score.
          multiplier = inputScores(0)
          debugString = (multiplier * 100.0).ToString("F3")
        Else
          'Weighted average of the top inputs
          Dim sortOrder() As Integer
          ReDim sortOrder(m_InputColumns.Count - 1)
          For inputScoreIndex = 0 To m_InputColumns.Count - 1
            sortOrder(inputScoreIndex) = inputScoreIndex
          Next

          ' Sorts the input positions from highest to lowest score with an exchange sort, leaving
          ' the scores themselves in place.
          For inputScoreIndex = 0 To m_InputColumns.Count - 2
            For innerIndex As Integer = inputScoreIndex + 1 To m_InputColumns.Count - 1
              If inputScores(sortOrder(inputScoreIndex)) < inputScores(sortOrder(innerIndex)) Then
                Dim tempInt As Integer = sortOrder(inputScoreIndex)
                sortOrder(inputScoreIndex) = sortOrder(innerIndex)
                sortOrder(innerIndex) = tempInt
              End If
            Next
          Next

          If forceTryInputs Then
            'Use the highest value multipled by current score and 50% weight.
            debugString = "Best(" + (inputScores(sortOrder(0)) * 100).ToString("F3") + ")"
            ' When only new inputs are being tried, the best score alone is used, floored at
            ' MINIMUM_WEIGHT_ONLY_BEST_INPUT.
            multiplier = inputScores(sortOrder(0))
            If multiplier < MINIMUM_WEIGHT_ONLY_BEST_INPUT Then
              multiplier = MINIMUM_WEIGHT_ONLY_BEST_INPUT
              debugString += ",Thresh(" + MINIMUM_WEIGHT_ONLY_BEST_INPUT.ToString("F3") + ")"
            End If
          Else
            'Weighted average by rank.
            'Weighted average with more weight on the most influential inputs
            Dim currentWeight As Double = 0.0
            Dim totalWeight As Integer = 0
            Dim addWeight As Integer
            Dim modelInputIndex As Integer
            For inputScoreIndex = 0 To m_InputColumns.Count - 1
              ' Rank weights run from n for the best input down to 1 for the worst. Scores 0.9,
              ' 0.6 and 0.3 give (3*0.9 + 2*0.6 + 1*0.3) / 6 = 0.7.
              addWeight = m_InputColumns.Count - inputScoreIndex
              totalWeight += addWeight

              modelInputIndex = sortOrder(inputScoreIndex)
              currentWeight += (inputScores(modelInputIndex) * addWeight)
              'force display to F3
              If debugString <> "" Then
                debugString += ","
              End If
              debugString += addWeight & "*" & (inputScores(modelInputIndex) * 100.0).ToString("F3")
            Next

            multiplier = currentWeight / totalWeight
            'Input quality multiplier.
            debugString = "WAvg(" + debugString & ")"
          End If
        End If

        ' Outside model scoring, the result is halved once for each repeated column ID in the
        ' combined input list. The list A, X, Y, B, X sorts to one adjacent X pair, giving * 0.5.
        If Not forModel Then
          'Log that there are no repeating inputs
          'Formerly only logged if less than minimum.
          Dim inputList As List(Of Long) = CombinedInputColumnList()
          inputList.Sort()

          Dim repeatsDetected As Integer = 0
          Dim previousColumnID As Integer = -1
          For Each columnID As Integer In inputList
            If columnID = previousColumnID Then
              repeatsDetected += 1
            End If

            previousColumnID = columnID
          Next

          If repeatsDetected > 0 Then
            multiplier *= (0.5 ^ (Math.Max(repeatsDetected, 0)))
            debugString += "/REPEAT" & repeatsDetected
          End If
        End If

        'Create the displayed string.
        previousValue = multiplier * 100.0#
        previousMultiplier = previousValue.ToString("F3")

        ' The single-input case yields "DATA[80.000]". Other cases yield forms such as
        ' "DATA[70.000 from WAvg(...)]".
        If (previousMultiplier = debugString) Then
          debugString = "DATA[" & previousMultiplier & "]"
        Else
          debugString = "DATA[" & previousMultiplier & " from " & debugString & "]"
        End If
      End If

      'Add a heavy bias against nodes that are not contributing.
      If (contributionCountThreshold > 0.0) AndAlso (evolutionWeight = 0.0) Then
        Dim totCC As Integer = 0
        Dim maxCC As Integer = 0
        For Each processingColumn As clsDPProcessingDataColumn In m_InputColumns
          totCC += processingColumn.NeuralContributionCount

          If processingColumn.NeuralContributionCount > maxCC Then
            maxCC = processingColumn.NeuralContributionCount
          End If
        Next
        avgContributionCount = CInt(totCC / m_InputColumns.Count)

        'Add count of number of other nodes processed to greatest.
        avgContributionCount = CInt((avgContributionCount + maxCC) / 2.0#)

        jogAdd = Math.Max((contributionCountThreshold - avgContributionCount) / contributionCountThreshold, -1.0#) * INPUT_AVGCONTRIBUTIONCOUNT_MAXEFFECT_PERCENTAGE + 1.0

        'Add in jog penalty if not partial...
        If (jogAdd > 1.0 OrElse allowJogPenalty) Then
          multiplier = multiplier * jogAdd
          debugString += "*Jog(" & (jogAdd * 100.0).ToString("F1") & "%)"
        End If
      End If
    Else
      multiplier = 1
    End If

    Return multiplier
  End Function

  ''' <summary>
  ''' The plain mean of the input scores, for example (0.9 + 0.6 + 0.3) / 3 = 0.6. It is 0 when
  ''' there are no inputs.
  ''' </summary>
  Public Function ScoreMultiplier_AverageDataScore(modelPartialIndex As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Dim avgScore As Double
    Dim column As clsDPProcessingDataColumn

    avgScore = 0.0
    If NumberOfInputs > 0 Then
      For Each column In m_InputColumns
        avgScore += column.ScoreMultiplier("", modelPartialIndex, 0, connection, False)
      Next column
      avgScore = avgScore / NumberOfInputs
    End If

    Return avgScore
  End Function

  ''' <summary>
  ''' Compares input spreads. Each input's spread is the absolute training mean, replaced by the
  ''' standard deviation when multi-pass statistics exist and the deviation is larger. The result is
  ''' the smallest spread over the largest, so spreads of 2 and 8 give 0.25. With no inputs, or all
  ''' spreads 0, it is 1.
  ''' </summary>
  Public Function ScoreMultiplier_SimilarRange(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Dim maxStd As Double
    Dim minStd As Double
    Dim stdRatio As Double
    Dim inputColumn As clsDPProcessingDataColumn
    Dim stdToUse As Double

    maxStd = 0.0#
    minStd = Double.MaxValue
    For Each inputColumn In m_InputColumns
      stdToUse = Math.Abs(inputColumn.Statistics_Mean(clsDPDataAllocation.DataAllocationSetEnum.Training, connection))

      If (inputColumn.State() = clsDPExperimentColumn.ColumnStateEnum.MultiPassStatisticsAvailable) AndAlso (inputColumn.Statistics_StandardDeviation(clsDPDataAllocation.DataAllocationSetEnum.Training, Nothing) > stdToUse) Then
        stdToUse = inputColumn.Statistics_StandardDeviation(clsDPDataAllocation.DataAllocationSetEnum.Training, connection)
      End If

      If stdToUse > maxStd Then
        maxStd = stdToUse
      End If

      If stdToUse < minStd Then
        minStd = stdToUse
      End If
    Next inputColumn

    If maxStd > 0 Then
      stdRatio = minStd / maxStd
    Else
      stdRatio = 1.0
    End If

    Return stdRatio
  End Function

  ''' <summary>
  ''' Fills the caller's array with one input swept to a training percentile and every other input
  ''' held at its training minimum, median or maximum for pass 1, 2 or 3. ditherInputIndex is
  ''' 0-based, and the array must hold at least one slot per input.
  ''' </summary>
  Public Function SensitivityInputDataArray(ditherInputIndex As Integer, pass As Integer, inputPercentile As Integer,
                                            ByRef inputArray() As Double,
                                            Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim inputColumn As clsDPProcessingDataColumn
    Dim index As Integer
    Dim dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum

    success = True
    Try
      dataAllocationSet = clsDPDataAllocation.DataAllocationSetEnum.Training

      index = 0
      For Each inputColumn In m_InputColumns
        If index = ditherInputIndex Then
          inputArray(index) = inputColumn.Statistics_Percentile(inputPercentile, dataAllocationSet, connection)
          ' Double.MaxValue means no percentile value was found. Percentiles 0, 50 and 100 then
          ' fall back to the minimum, median and maximum, and any other percentile fails.
          If inputArray(index) = Double.MaxValue Then
            If inputPercentile = 0 Then
              inputArray(index) = inputColumn.Statistics_MinValue(dataAllocationSet)
            ElseIf inputPercentile = 50 Then
              inputArray(index) = inputColumn.Statistics_Median(dataAllocationSet)
            ElseIf inputPercentile = 100 Then
              inputArray(index) = inputColumn.Statistics_MaxValue(dataAllocationSet)
            Else
              success = False
            End If
          End If
        Else
          If pass = 1 Then
            inputArray(index) = inputColumn.Statistics_MinValue(dataAllocationSet)
          ElseIf pass = 2 Then
            inputArray(index) = inputColumn.Statistics_Median(dataAllocationSet)
          ElseIf pass = 3 Then
            inputArray(index) = inputColumn.Statistics_MaxValue(dataAllocationSet)
          Else
            ' A pass outside 1 to 3 fails, but the loop still fills the remaining slots.
            success = False
          End If
        End If
        index += 1
      Next inputColumn
    Catch exception As Exception
      ' An exception, such as an array shorter than the input list, makes the method return False.
      success = False
    End Try

    SensitivityInputDataArray = success
  End Function

#Region "Recall Functions"

  ''' <summary>
  ''' Reads the current row into the columns for its allocation set. Inputs are read unless only
  ''' desired and outputs are being recalled, desired columns unless function outputs are being
  ''' generated, and outputs only in the two recall modes. A failing column does not stop the others
  ''' from being read.
  ''' </summary>
  Public Function ReadInputData_OneRow(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim normalContinue As Boolean
    Dim dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum
    Dim offsetInSet As Long
    Dim columnIndex As Integer
    Dim inputColumn As clsDPProcessingDataColumn
    Dim columnOffset As Integer
    Dim desiredColumn As clsDPProcessingDataColumn
    Dim outputColumn As clsDPProcessingDataColumn
    Dim exception As Exception

    success = True
    message = ""
    normalContinue = False

    Try
      offsetInSet = 0
      dataAllocationSet = DataAllocationSetForCurrentRow(offsetInSet, 0, connection)
      
      ' An offset of -1 means the row has no place in any set. The message then records the mode,
      ' whether the allocation is sequential, the sequence number and the total rows.
      If (offsetInSet = -1) Then
        success = False
        message = "Allocation set not available. ProcType=" & ProcessingTypeEnumString(CInt(m_ProcessingType))
        If m_DataAllocation.IsSequential Then
          message += ", Sequential"
        Else
          message += ", Not Sequential"
        End If
        message += ", CRSN=" & m_CurrentRowSequenceNumber & ", TPRows=" & m_TotalProjectRows
        Exit Try
      End If

      If m_ProcessingType <> ProcessingTypeEnum.RecallDesiredAndOutputs Then
        'Read the input data for this set.
        columnIndex = 0
        For Each inputColumn In m_InputColumns
          If Not inputColumn.ReadData_OneRow(dataAllocationSet, connection) Then
            success = False
            message = "Read input failed."
          Else
            ' Each input updates its covariance with every earlier input, so every pair is counted
            ' once. Four inputs give 3 + 2 + 1 = 6 updates per row.
            If columnIndex > 0 Then
              For columnOffset = 0 To columnIndex - 1
                'Accumulate covariences for every numeric value.
                If Not inputColumn.UpdateCovariance(dataAllocationSet, m_InputColumns(columnOffset), connection) Then
                  success = False
                  message = "UpdateCovariance failed."
                End If
              Next columnOffset
            End If
          End If
          columnIndex += 1
        Next inputColumn
      End If

      If m_ProcessingType <> ProcessingTypeEnum.GenerateFunctionOutputs Then
        'Read the desired data for this set.
        For Each desiredColumn In m_DesiredColumns
          If Not desiredColumn.ReadData_OneRow(dataAllocationSet, connection) Then
            success = False
            message = "Read desired failed."
          End If
        Next desiredColumn
      End If

      ' Outputs are read in recall so their values can be shown before statistics are finalized.
      If (m_ProcessingType = ProcessingTypeEnum.RecallDesiredAndOutputs) OrElse (m_ProcessingType = ProcessingTypeEnum.RecallAllColumnsInDisplayOrder) Then
        'Read the output data from this set.
        'We do this so that we can display it previous to finalization.
        For Each outputColumn In m_OutputColumns
          If Not outputColumn.ReadData_OneRow(dataAllocationSet, connection) Then
            success = False
            message = "Read output failed."
          End If
        Next outputColumn
      End If
    Catch exception
      success = False
      message = clsDPMessage.GenerateExceptionMessageText(exception, MethodBase.GetCurrentMethod)
    End Try

    General_GenerateFailMessage(success, "ProcessingData.ReadInputData_OneRow", message)

    ReadInputData_OneRow = success
  End Function

  ''' <summary>
  ''' Checks the allocation, allocates cleared arrays, and runs a prescan that copies each training
  ''' and cross-validation row's input and desired values into m_DataArray at the row's offset in
  ''' its set. It then checks that every allocated array is fully Loaded. A stop request returns
  ''' False.
  ''' </summary>
  Public Function ReadInputAndDesiredDataToArrays(projectID As Integer, experimentID As Integer, threadController As clsDPThreadController, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal trainingSetIncludesCrossVal As Boolean = False, Optional ByVal overrideTrainingSetRows As Integer = 0, Optional ByRef errorMessage As String = "") As Boolean
    Dim success As Boolean
    Dim dataAllocation As clsDPDataAllocation.DataAllocationSetEnum
    Dim allocationOffset As Long
    Dim columnIndex As Integer
    Dim inputColumn As clsDPProcessingDataColumn
    Dim desiredColumn As clsDPProcessingDataColumn
    Dim usageType As DataUsageTypeEnum
    Dim exception As Exception

    success = True
    errorMessage = ""

    If (m_DataAllocation Is Nothing) Then
      success = False
      errorMessage = "Training set definition not set."
    ElseIf (NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training, True, threadController, connection, trainingSetIncludesCrossVal, overrideTrainingSetRows) = 0) Then
      success = False
      errorMessage = "No rows associated with training set."
    Else
      'If we're using a routing table, then we'll need to reload it.
      If (Not m_DataAllocation.IsSequential) AndAlso (m_DataAllocation.UsageType = clsDPDataAllocation.UsageTypeEnum.ExperimentAllocation) Then
        ' Non-sequential experiment allocation reloads its routing table first, so offsets follow
        ' the current project and experiment.
        If Not m_DataAllocation.SetRoutingTableInformation(projectID, experimentID) Then
          success = False
          errorMessage = "Could not reload routing table."
        End If
      End If

      If (success) Then
        ' Clearing is required because the writes below use verifyZero to find cells written
        ' twice.
        If (Not AllocateDataArrays(True, trainingSetIncludesCrossVal, overrideTrainingSetRows)) Then 'Clear any previous data.
          success = False
          errorMessage = "Could not allocate data sets."
        End If
      End If

      If success Then
        'Prescan the data prior to transferring it to arrays.
        Try
          If OpenData(ProcessingTypeEnum.PrescanInputsAndDesired, connection) Then
            Try
              'No output filenames are allocated in a prescan because we are never writing the data
              'out (recall).
              If Not HaveInputDataPastEndOfData(errorMessage) Then
                'Step through all of the data...
                While Not HaveInputDataPastEndOfData() AndAlso success AndAlso Not threadController.StopRequested(False)

                  'Read through all of the training data.
                  If ReadInputData_OneRow(connection) Then
                    allocationOffset = 0
                    dataAllocation = DataAllocationSetForCurrentRow(allocationOffset, overrideTrainingSetRows, connection)

                    ' When cross-validation is folded into training, both blocks share the
                    ' training array. Training rows are shifted past the cross-validation block
                    ' when cross-validation comes first in the sequence. Cross-validation rows are
                    ' relabelled Training and, in the other sequences, shifted past the training
                    ' block. With 700 training and 150 cross-validation rows in
                    ' Train_CrossVal_Test order, cross-validation offsets 0 to 149 become 700 to
                    ' 849.
                    If (trainingSetIncludesCrossVal) Then
                      If (dataAllocation = clsDPDataAllocation.DataAllocationSetEnum.Training) Then
                        If (m_DataAllocation.DataSequence = clsDPDataAllocation.DataSequenceEnum.CrossVal_Train_Test) OrElse
                          (m_DataAllocation.DataSequence = clsDPDataAllocation.DataSequenceEnum.Test_CrossVal_Train) Then 'CV after TR
                          allocationOffset += NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.CrossVal)
                        End If
                      ElseIf (dataAllocation = clsDPDataAllocation.DataAllocationSetEnum.CrossVal) Then
                        dataAllocation = clsDPDataAllocation.DataAllocationSetEnum.Training
                        If (m_DataAllocation.DataSequence = clsDPDataAllocation.DataSequenceEnum.Stratified) OrElse
                            (m_DataAllocation.DataSequence = clsDPDataAllocation.DataSequenceEnum.Random) OrElse
                            (m_DataAllocation.DataSequence = clsDPDataAllocation.DataSequenceEnum.Train_CrossVal_Test) OrElse
                            (m_DataAllocation.DataSequence = clsDPDataAllocation.DataSequenceEnum.Test_Train_CrossVal) Then ' TR after CV
                          allocationOffset += NumberOfRows(clsDPDataAllocation.DataAllocationSetEnum.Training)
                        End If
                      End If
                    End If

                    ' Only sets whose enum value is at most CrossVal are copied. Other rows are
                    ' read for statistics but stored nowhere.
                    If (dataAllocation <= clsDPDataAllocation.DataAllocationSetEnum.CrossVal) Then
                      'Write it to the training data set for now.
                      columnIndex = 0
                      For Each inputColumn In m_InputColumns
                        ' A cell that already holds a non-zero value, or an offset past the
                        ' allocated rows, fails the write. This is reported as possible overrun of
                        ' the allocated space.
                        If Not m_DataArray(dataAllocation, DataUsageTypeEnum.Input).SetValueAtRowColumn(inputColumn.CurrentValue, CInt(allocationOffset), columnIndex, True) Then
                          success = False
                          errorMessage = "Load input value failed. May have walked off allocated space."
                        End If
                        columnIndex += 1
                      Next inputColumn

                      columnIndex = 0
                      For Each desiredColumn In m_DesiredColumns
                        If Not m_DataArray(dataAllocation, DataUsageTypeEnum.Desired).SetValueAtRowColumn(desiredColumn.CurrentValue, CInt(allocationOffset), columnIndex, True) Then
                          success = False
                          errorMessage = "Load desired value failed. May have walked off allocated space."
                        End If
                        columnIndex += 1
                      Next desiredColumn
                    End If

                    'Advance to the next row.
                    If success Then
                      ' The loop advances only after a clean row. A failed advance ends it through
                      ' success.
                      success = AdvanceCurrentRow()
                    End If
                  Else
                    success = False
                  End If
                End While

              Else
                success = False
                errorMessage = "Missing Data: " + errorMessage
              End If
            Catch exception
              success = False
              errorMessage = clsDPMessage.GenerateExceptionMessageText(exception, MethodBase.GetCurrentMethod, "processing")
            Finally
              ' Input and desired statistics are finalized only after a full, unstopped run.
              ' Output statistics are never finalized here.
              If Not CloseData((success AndAlso Not threadController.StopRequested(False)), False, connection) Then
                success = False
                errorMessage = "Could not close data."
              End If
            End Try

            If success AndAlso Not threadController.StopRequested(False) Then
              For dataAllocation = clsDPDataAllocation.DataAllocationSetEnum.Training To clsDPDataAllocation.DataAllocationSetEnum.CrossVal
                If (HasTrainingRange(dataAllocation)) Then
                  For usageType = DataUsageTypeEnum.Input To DataUsageTypeEnum.Desired
                    If (NumberOfColumnsWithUsageType(usageType) > 0) Then
                      ' Every array that has rows must have had each cell written. A gap gives a
                      ' message such as "Training Input not loaded: Set 5 values of 12 (3*4),
                      ' Allocation: ...".
                      If (m_DataArray(dataAllocation, usageType).m_State <> DataArray.DataArrayState.Loaded) Then
                        success = False
                        errorMessage = clsDPDataAllocation.DataAllocationSetEnumString(dataAllocation) & " " & DataUsageTypeEnumString(usageType) & " not loaded: " & m_DataArray(dataAllocation, usageType).StateDescription() & ", Allocation: " & m_DataAllocation.ReportString()
                      End If
                    End If
                  Next
                End If
              Next
            End If
          Else
            success = False
            errorMessage = "Could not open data."
          End If
        Catch exception
          success = False
          errorMessage = clsDPMessage.GenerateExceptionMessageText(exception, MethodBase.GetCurrentMethod, "open")
        End Try
      End If
    End If

    ' As in PrescanData, a stop request is passed on as a success flag while the method still
    ' returns False.
    General_GenerateFailMessage(success OrElse Not threadController Is Nothing AndAlso threadController.StopRequested(False), "ProcessingData.ReadInputAndDesiredDataToArrays", errorMessage)

    ReadInputAndDesiredDataToArrays = success
  End Function

  ''' <summary>
  ''' assumes that both value one datarow will go into the training set.
  ''' </summary>
  Public Function SetCurrentOutputDataArray(ByRef outputArray() As Double, Optional ByVal updateOutputStatisticsForCostRange As Boolean = False, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim index As Integer
    Dim bestDesiredInput As Integer
    Dim bestDesiredAbsValue As Double
    Dim bestOutputInput As Integer
    Dim bestOutputAbsValue As Double
    Dim experimentalDesired As Double
    Dim experimentalOutput As Double
    Dim classificationModelWithOutputCost As Boolean
    Dim outputColumn As clsDPProcessingDataColumn
    Dim exception As Exception

    success = True
    message = ""

    Try
      index = 0
      bestDesiredInput = -1
      bestDesiredAbsValue = 0
      bestOutputInput = -1
      bestOutputAbsValue = 0
      classificationModelWithOutputCost = False
      If (Not m_Model Is Nothing) AndAlso (m_Model.ProjectType = clsDPProject.ProjectTypeEnum.Classification) Then
        classificationModelWithOutputCost = True
      End If

      For Each outputColumn In m_OutputColumns
        If outputColumn.SetCurrentValue(outputArray(index)) Then
          If updateOutputStatisticsForCostRange Then
            ' The row's current allocation set and sequence number go along with each value, so
            ' statistics are kept per set.
            If Not outputColumn.UpdateOutputStatisticsWithCurrentValueAndDesired(m_DesiredColumns(index).CurrentValue, DataAllocationSetForCurrentRow(0, 0, connection), CInt(m_CurrentRowSequenceNumber), connection) Then
              success = False
              message = "UpdateOutputStatisticsWithCurrentValueAndDesired failed."
            End If

            If (classificationModelWithOutputCost) Then
              If (m_OutputColumns.Count = 1) Then
                'Handle the unary output case.
                'Different processing if unary input.
                'Find the last experimental input that occurred.
                'The last that is at 100% or has changed from un-activated to activated.

                'Need to know actual desired...
                If (Math.Abs(m_DesiredColumns(index).CurrentValue()) <> 0.0) Then
                  bestDesiredInput = index
                Else
                  bestDesiredInput = index + 1
                End If

                'Not the best, simply the class.
                If (Math.Abs(outputArray(index)) >= 0.5) Then
                  bestOutputInput = index
                Else
                  bestOutputInput = index + 1
                End If
              Else
                'Check greatest desired (begin with 1 due to toe-digging).
                'NOTE: When classes are present, output is positive and desired is best.
                'Also note: If using THESIS to predict a 3rd class, and another class reactivates, then it may be predicted.  Perhaps needs to be caught somehow.
                If (Math.Abs(m_DesiredColumns(index).CurrentValue()) > bestDesiredAbsValue) Then
                  bestDesiredAbsValue = Math.Abs(m_DesiredColumns(index).CurrentValue())
                  bestDesiredInput = index
                End If

                'Also check greatest value output.
                If (Math.Abs(outputArray(index)) > bestOutputAbsValue) Then
                  bestOutputAbsValue = Math.Abs(outputArray(index))
                  bestOutputInput = index
                End If
              End If
            End If
          End If
        Else
          success = False
          message = "Column.SetCurrentValue failed."
        End If
        index += 1
      Next outputColumn

      If success Then
        If (updateOutputStatisticsForCostRange) AndAlso (Not m_Model Is Nothing) Then
          If (classificationModelWithOutputCost) Then
            'If both were found.
            If (bestDesiredInput > -1) AndAlso (bestOutputInput > -1) Then
              If Not m_Model.UpdateOutputStatisticsForRow(bestDesiredInput, bestOutputInput, DataAllocationSetForCurrentRow(0, 0, connection), Nothing) Then
                success = False
                message = "Model.UpdateOutputStatisticsForRow failed."
              End If
            End If
          End If
        End If
      End If
    Catch exception
      success = False
      message = clsDPMessage.GenerateExceptionMessageText(exception, MethodBase.GetCurrentMethod)
    End Try

    General_GenerateFailMessage(success, "ProcessingData.SetCurrentOutputDataArray", message)

    SetCurrentOutputDataArray = success
  End Function

  ''' <summary>
  ''' The index is 1-based. An index out of range returns False.
  ''' </summary>
  Public Function SetOutputNeuralDesiredStatistics(index As Integer,
                                                   stdev As Double,
                                                   minValue As Double,
                                                   maxValue As Double,
                                                   dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum,
                                                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim outputColumn As clsDPProcessingDataColumn

    success = True
    outputColumn = OutputAtIndex(index)
    If Not outputColumn Is Nothing Then
      success = outputColumn.UpdateNeuralDesiredStatistics(stdev, minValue, maxValue, dataAllocationSet, connection)
    Else
      success = False
    End If

    General_GenerateFailMessage(success, "ProcessingData.SetOutputNeuralDesiredStatistics", "")

    SetOutputNeuralDesiredStatistics = success
  End Function

  ''' <summary>
  ''' Marks every output null, for rows where no output is produced. Every column is handled even
  ''' after one fails.
  ''' </summary>
  Public Function SetOutputsToNull() As Boolean
    Dim success As Boolean
    Dim outputColumn As clsDPProcessingDataColumn

    success = True
    For Each outputColumn In m_OutputColumns
      If Not outputColumn.SetCurrentValueToNull() Then
        success = False
      End If
    Next outputColumn

    SetOutputsToNull = success
  End Function

  ''' <summary>
  ''' The index is 1-based, as in OutputAtIndex.
  ''' </summary>
  Public Function SetOutputValue(index As Integer, value As Double) As Boolean
    Dim success As Boolean
    Dim outputColumn As clsDPProcessingDataColumn

    success = True
    outputColumn = OutputAtIndex(index)
    If Not outputColumn Is Nothing Then
      success = outputColumn.SetCurrentValue(value)
    Else
      success = False
    End If

    SetOutputValue = success
  End Function

  ''' <summary>
  ''' Passes through to the model, and returns False when there is none. SetWeightString below works
  ''' the same way.
  ''' </summary>
  Public Function SetTrainingStatistics(trainingEpochs As Integer, trainingEpochOfBest As Integer, trainingSeconds As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean

    success = True
    If Not m_Model Is Nothing Then
      success = m_Model.SetTrainingStatistics(trainingEpochs, trainingEpochOfBest, trainingSeconds, connection)
    Else
      success = False
    End If

    SetTrainingStatistics = success
  End Function

  Public Function SetWeightString(weightString As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean

    success = True
    If Not m_Model Is Nothing Then
      success = m_Model.SetWeightString(weightString, connection)
    Else
      success = False
    End If

    SetWeightString = success
  End Function

#End Region 'Methods supporting recall of predicted data.

  Public ReadOnly Property TestingSetFirstRow() As Long
    Get
      If Not m_DataAllocation Is Nothing Then
        TestingSetFirstRow = m_DataAllocation.TestingSetFirstRow
      Else
        TestingSetFirstRow = -1
      End If
    End Get
  End Property

  Public ReadOnly Property TestingSetPercent() As Double
    Get
      If Not m_DataAllocation Is Nothing Then
        TestingSetPercent = m_DataAllocation.TestingSetPercent
      Else
        TestingSetPercent = -1
      End If
    End Get
  End Property

  Public ReadOnly Property TestingSetRows() As Long
    Get
      If Not m_DataAllocation Is Nothing Then
        TestingSetRows = m_DataAllocation.TestingSetRows
      Else
        TestingSetRows = -1
      End If
    End Get
  End Property

  Public ReadOnly Property TrainingSetFirstRow() As Long
    Get
      If Not m_DataAllocation Is Nothing Then
        TrainingSetFirstRow = m_DataAllocation.TrainingSetFirstRow
      Else
        TrainingSetFirstRow = -1
      End If
    End Get
  End Property

  Public ReadOnly Property TrainingSetPercent() As Double
    Get
      If Not m_DataAllocation Is Nothing Then
        TrainingSetPercent = m_DataAllocation.TrainingSetPercent
      Else
        TrainingSetPercent = -1
      End If
    End Get
  End Property

  Public ReadOnly Property TrainingSetRows() As Long
    Get
      If Not m_DataAllocation Is Nothing Then
        TrainingSetRows = m_DataAllocation.TrainingSetRows
      Else
        TrainingSetRows = -1
      End If
    End Get
  End Property

  ''' <summary>
  ''' Needs a connection with a live transaction. For each output table it adds a record and writes
  ''' its ID, then writes each output column for the current set, then updates the output tables.
  ''' The columns are written between AddNew and Update, which is when their values go into the new
  ''' record.
  ''' </summary>
  Public Function WriteOutputData_OneRow(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim success As Boolean
    Dim message As String
    Dim rowId As Integer
    Dim foundOutput As Boolean
    Dim outputDataTable As clsDPProcessingDataTable
    Dim newRecord As Boolean
    Dim outputColumn As clsDPProcessingDataColumn
    Dim dataTable As clsDPProcessingDataTable
    Dim exception As Exception

    success = True
    message = ""

    Try
      If connection Is Nothing Then
        success = False
        message = "Connection missing."
        Exit Try
      End If

      If connection.CheckTransaction() Then
        If Not m_DataTables Is Nothing Then
          'Add new rows for the new output records.
          '(DANGEROUS ASSUMPTION THAT OUTPUT DATABASE HAS ID).
          rowId = CInt(m_CurrentRowSequenceNumber)
          foundOutput = False
          For Each outputDataTable In m_DataTables
            If outputDataTable.IsForOutput Then
              foundOutput = True
              If rowId = -1 Then
                success = False
                message = "Could not obtain row ID before output table opened."
              ElseIf Not outputDataTable.AddNew() Then
                success = False
                message = "DataTable.AddNew failed for " & outputDataTable.ReportString
              ElseIf Not outputDataTable.WriteColumnValue("ID", rowId, False) Then
                success = False
                message = "Could not set row ID."
              End If
            Else
              ' Non-output tables are read for their ID only when no sequence-based ID is
              ' available.
              If rowId = -1 Then 'Read ID from data table.
                newRecord = False
                If Not outputDataTable.ReadColumnValue("ID", rowId, newRecord) OrElse newRecord Then
                  success = False
                  message = "Could not obtain row ID from input table."
                End If
              End If
            End If
          Next outputDataTable

          ' Having no output table fails the call, because there is no record to write to.
          If Not foundOutput Then
            success = False
            message = "No output tables defined."
          End If
        Else
          success = False
          message = "No datatables defined."
        End If

        If (success) Then
          'Write each of the output columns to the appropriate record.
          If (Not m_OutputColumns Is Nothing) AndAlso (m_OutputColumns.Count > 0) Then
            For Each outputColumn In m_OutputColumns
              ' Each column gets the set of the current row, so output values and their per-set
              ' statistics stay in step.
              If Not outputColumn.WriteData_OneRow(DataAllocationSetForCurrentRow(0, 0, connection), connection) Then
                success = False
                message = "Column.WriteData_OneRow failed for " & outputColumn.ReportString()
              End If
            Next outputColumn
          Else
            success = False
            message = "No output columns defined."
          End If
        End If

        'Update all of the outputs.
        If (success) Then
          For Each dataTable In m_DataTables
            If dataTable.IsForOutput Then
              If Not dataTable.Update(connection) Then
                success = False
                message = "DataTable.Update failed for " & dataTable.ReportString
              End If
            End If
          Next dataTable
        End If
      Else
        success = False
        message = "The transaction associated with this connection has been zombied."
      End If
    Catch exception
      success = False
      message = clsDPMessage.GenerateExceptionMessageText(exception, MethodBase.GetCurrentMethod)
    End Try

    General_GenerateFailMessage(success, "ProcessingData.WriteOutputData_OneRow", message)

    WriteOutputData_OneRow = success
  End Function

#End Region 'Database Load Functions

End Class
