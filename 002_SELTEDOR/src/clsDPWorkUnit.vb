Imports System.ServiceModel
Imports PLUSManaged


Partial Friend Class clsDPWorkUnit
  Inherits clsDPCalculationObject

  ''' <summary>
  ''' Looked up by the numeric value of a WorkUnitStateEnum, as UpdatePercentComplete does in its
  ''' error text, so the order of entries must follow the enum's values.
  ''' </summary>
  Public Shared WorkUnitStateEnumString() As String = { _
  "Unset", _
  "Pending", _
  "Running", _
  "Completed", _
  "Failed", _
  "Invalidated"}

  ''' <summary>
  ''' Looked up by position, so the order must follow the numeric values of
  ''' SpecialProcessingTypeEnum; the first two positions read n/a.
  ''' </summary>
  Public Shared SpecialProcessingTypeEnumString_Accelerator() As String = { _
  "n/a", _
  "n/a", _
  "Preferred", _
  "Loading", _
  "Training", _
  "Trained"}

  ''' <summary>
  ''' Returned by Object_ClassName and Object_ClassFriendlyName below; Storage_TableNameConst names
  ''' the table that holds these records.
  ''' </summary>
  Public Const Object_ClassNameConst As String = "clsDPWorkUnit"
  Public Const Object_ClassFriendlyNameConst As String = "Work Unit"
  Public Const Storage_TableNameConst As String = "WorkUnits"

  Public Const OUTPUTFILE_PREFIX As String = "NDDP_"
  Public Const OUTPUTFILE_DATA_EXTENSION As String = ".csv"
  Public Const OUTPUTFILE_WEIGHTS_EXTENSION As String = ".nsw"

  ''' <summary>
  ''' UpdatePercentComplete writes progress to the database only when strictly more than this many
  ''' seconds have passed since the last database write.
  ''' </summary>
  Public Const STATUS_DATABASE_UPDATE_DELAY_SECONDS As Integer = 5

  Public Const DELINQUENT_MINUTES As Integer = 15
  Public Const DELINQUENT_MINUTES_ONERROR As Integer = 5

  Public Const EXTERNAL_SENSITIVITY_DITHER As Double = 1 / 10

  Public Const WORKUNITS_ACTIVE_ANALYSIS As Integer = 20

  ''' <summary>
  ''' SetState turns a requested Failed back into Pending while m_FailCount is below this value,
  ''' adding one each time. From a count of 0, five Failed requests become Pending (count ends at 5)
  ''' and the sixth one sticks.
  ''' </summary>
  Public Const MAX_FAIL_COUNT As Integer = 5

  ''' <summary>
  ''' Fractions of a training run split into load, train, recall and stats bands; each end equals
  ''' the next start, so the bands cover 0 to 1 without gaps.
  ''' </summary>
  Public Const STATUS_TRAIN_LOAD_END As Double = 0.1
  Public Const STATUS_TRAIN_TRAIN_START As Double = 0.1
  Public Const STATUS_TRAIN_TRAIN_END As Double = 0.5
  Public Const STATUS_TRAIN_RECALL_START As Double = 0.5
  Public Const STATUS_TRAIN_RECALL_END As Double = 0.9
  Public Const STATUS_TRAIN_STATS_START As Double = 0.9
  Public Const STATUS_TRAIN_STATS_END As Double = 1

  ''' <summary>
  ''' Built in the task constructor from the task's name plus SubtaskName when subtaskNumber &gt; 0;
  ''' ReportString falls back to "Work Unit #" and the ID when this is empty.
  ''' </summary>
  Protected m_DisplayName As String  ' name of task, including subtask designator

  Protected m_TaskID As Integer

  Protected m_State As WorkUnitStateEnum

  Protected m_ProcessingDefinitionID As Integer

  ''' <summary>
  ''' None means not neural; IsNeuralProcessing and IsUsingAccelerator read only this field and load
  ''' nothing.
  ''' </summary>
  Protected m_SpecialProcessingType As SpecialProcessingTypeEnum
  ''' <summary>
  ''' Database-side copies of progress and time, changed by SetState and by the throttled write in
  ''' UpdatePercentComplete.
  ''' </summary>
  Protected m_PercentComplete_Database As Double
  Protected m_LastStatusUpdate_Database As DateTime ' last percent complete / status update sent do the database

  ''' <summary>
  ''' Zero means the unit is the whole task, and no subtask suffix is added to the display name.
  ''' </summary>
  Protected m_SubtaskNumber As Integer

  ''' <summary>
  ''' Filled with MyComputerID() each time SetState moves the unit to Running.
  ''' </summary>
  Protected m_ComputerID As Integer

  ''' <summary>
  ''' Counts Failed requests that SetState turned back into Pending; a general error does not add to
  ''' it.
  ''' </summary>
  Protected m_FailCount As Integer

  Protected m_Data As clsDPProcessingData

  ''' <summary>
  ''' Cached parent objects, filled lazily by Storage_LoadProcessingDefinition and Storage_LoadTask
  ''' and dropped by ReleaseResources.
  ''' </summary>
  Protected m_ProcessingDefinition As clsDPProcessingDefinition
  Protected m_Task As clsDPTask

  ' --- local to this instance but NOT stored in database: ---
  Protected m_PercentComplete_Local As Double  ' percent between 0 and 100% complete
  ''' <summary>
  ''' Compared with m_LastStatusUpdate_Database in UpdatePercentComplete to decide when the next
  ''' database write is due.
  ''' </summary>
  Protected m_LastStatusUpdate_Local As DateTime ' time of last percent complete / status update

  ''' <summary>
  ''' Each constructor allocates one element, so the array exists after construction.
  ''' </summary>
  Protected m_TemporalBuffer() As Double

  ' added for keeping the thread controller and a pointer to self after an OnEpochEnded event
  ' so messages can be passed back and forth via thread callbacks
  Protected m_Callback_ThreadController As clsDPThreadController
  ''' <summary>
  ''' Epoch limits and last cost kept for the epoch callback; Clear sets all of them to zero.
  ''' </summary>
  Protected m_Callback_MaxEpochs As Integer
  Protected m_Callback_MaxEpochsWithoutImprovement As Integer
  Protected m_Callback_LastCost As Double

  ''' <summary>
  ''' Clear points this at HandleOnEpochEnded, so the delegate is set again on every Clear.
  ''' </summary>
  Protected m_OnEpochEndedDelegate As clsNDCSWNetwork.CSW_OnEpochEndedCallbackFunction

  Protected m_WaitingForHeavyCPUSection As Boolean

  ''' <summary>
  ''' When set, SetState turns Failed or Invalidated into Pending without counting a failure, just
  ''' as when Engine_HaveGeneralError reports an error.
  ''' </summary>
  Protected m_HaveLocalGeneralError As Boolean

  ' local set of flags to indicate that objects were locally loaded
  ' prevents the objects from being overwritten when the caller has
  ' an updated version of the object until the work unit takes ownership
  ' of the object
  Protected m_TaskLoadedLocally As Boolean
  Protected m_ProcessingDefinitionLoadedLocally As Boolean

  ' offset and size for progress decomposition of subfunctions
  Protected m_SubfunctionProgressOffset As Double
  ''' <summary>
  ''' UpdatePercentCompleteFromSubfunction maps a subfunction's progress as offset + percent * size,
  ''' so offset 0 and size 1 pass values through unchanged.
  ''' </summary>
  Protected m_SubfunctionProgressSize As Double

  ''' <summary>
  ''' Column names matching the stored fields of this record.
  ''' </summary>
  Public Const s_DisplayName As String = "DisplayName"
  Public Const s_TaskID As String = "TaskID"
  Public Const s_State As String = "State"
  Public Const s_ProcessingDefinitionID As String = "ProcessingDefinitionID"
  Public Const s_SpecialProcessingType As String = "SpecialProcessingType"
  Public Const s_PercentComplete As String = "PercentComplete"
  Public Const s_LastStatusUpdate As String = "LastStatusUpdate"
  Public Const s_SubtaskNumber As String = "SubtaskNumber"
  Public Const s_ComputerID As String = "ComputerID"
  Public Const s_FailCount As String = "FailCount"

  ''' <summary>
  ''' Passes False to the base constructor, the same argument the task constructor uses for
  ''' deferAddToDatabase.
  ''' </summary>
  Public Sub New()
    MyBase.New(False)

    ReDim m_TemporalBuffer(0)

  End Sub

  ''' <summary>
  ''' Fills the fields from an existing stored record through Storage_Reload instead of creating a
  ''' new one.
  ''' </summary>
  Public Sub New(dataWrapper As clsDPDataSetWrapper)
    MyBase.New(False)

    ReDim m_TemporalBuffer(0)

    Storage_Reload(dataWrapper, "")

  End Sub

  ''' <summary>
  ''' Builds a new Pending unit for sourceTask, or for one of its subtasks, and inserts its record
  ''' unless deferAddToDatabase is True.
  ''' </summary>
  Public Sub New(sourceTask As clsDPTask, _
                 Optional subtaskNumber As Integer = 0, _
                 Optional deferAddToDatabase As Boolean = False, _
                 Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New(deferAddToDatabase)

    ReDim m_TemporalBuffer(0)

    m_Task = sourceTask
    m_SubtaskNumber = subtaskNumber
    m_ProcessingDefinitionID = sourceTask.ProcessingDefinitionID
    ' May be Nothing when the task has not loaded its definition; the properties that need it load
    ' it later through Storage_LoadProcessingDefinition.
    m_ProcessingDefinition = sourceTask.ProcessingDefinitionIfLoaded

    m_TaskID = sourceTask.ID

    m_DisplayName = sourceTask.DisplayName(connection)

    ' Only neural tasks set the special type; other tasks leave the field as it was.
    If sourceTask.IsNeuralProcessing(connection) Then

      If sourceTask.IsAcceleratorPreferred(connection) Then
        m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorPreferred
      Else
        m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural
      End If

    End If

    ' Must come after the special type is set and m_Task is assigned, because SubtaskName returns
    ' text only when IsNeuralProcessing is True and reads the task's data allocation.
    If subtaskNumber > 0 Then
      m_DisplayName &= " " & SubtaskName(connection)
    End If

    m_State = WorkUnitStateEnum.Pending

    ' With deferAddToDatabase True no record is written here, so the unit has no stored row until
    ' the caller adds one.
    If deferAddToDatabase = False Then
      Storage_Add(connection, "")
    End If

  End Sub

  ''' <summary>
  ''' Resets every field to its empty value, ready for reuse or reload; it always returns True.
  ''' </summary>
  Public Overrides Function Clear() As Boolean

    Dim result As Boolean = True

    m_State = WorkUnitStateEnum.Unset

    m_TaskID = 0
    m_SubtaskNumber = 0

    m_DisplayName = ""

    m_SpecialProcessingType = SpecialProcessingTypeEnum.None

    ' OLE Automation zero date, which any real update time compares later than.
    m_LastStatusUpdate_Database = DateTime.FromOADate(0)

    m_LastStatusUpdate_Local = DateTime.FromOADate(0)

    m_PercentComplete_Database = 0
    m_PercentComplete_Local = 0

    m_ProcessingDefinitionID = 0

    m_ComputerID = 0
    m_FailCount = 0

    m_Data = Nothing

    m_Task = Nothing

    m_ProcessingDefinition = Nothing

    m_Callback_ThreadController = Nothing
    m_Callback_MaxEpochs = 0
    m_Callback_MaxEpochsWithoutImprovement = 0
    m_Callback_LastCost = 0.0#

    m_OnEpochEndedDelegate = AddressOf HandleOnEpochEnded

    m_WaitingForHeavyCPUSection = False

    m_HaveLocalGeneralError = False

    ' generate fail resets message state for next call to GenerateMessage or GenerateFailMessage
    GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod, "", "")

    m_TaskLoadedLocally = False
    m_ProcessingDefinitionLoadedLocally = False

    ' local offset and size for progress decomposition of subfunctions
    m_SubfunctionProgressOffset = 0
    m_SubfunctionProgressSize = 1 ' defaults to no modification

    Return result

  End Function

  ''' <summary>
  ''' Releases base resources first, then the data, definition and task. Each field is copied to a
  ''' temporary and set to Nothing before its release, so the field never points at a released
  ''' object, even if a release throws. An exception only turns the result False.
  ''' </summary>
  Public Overrides Function ReleaseResources() As Boolean

    Dim result As Boolean = MyBase.ReleaseResources()

    Try

      ' Data is always released, with this unit passed as the owner.
      If m_Data Is Nothing = False Then
        Dim dataTemp As clsDPProcessingData = m_Data
        m_Data = Nothing
        If dataTemp.ReleaseResources(Me) = False Then result = False
      End If

      If m_ProcessingDefinition Is Nothing = False Then
        Dim definitionTemp As clsDPProcessingDefinition = m_ProcessingDefinition
        m_ProcessingDefinition = Nothing
        ' DO NOT release processing definition just because dispatch is releasing resources
        ' as long as the definition was created with the work unit we "own" it
        ' therefore we decide when it dies -- or garbage collection does it eventually when ref count = 0
        If m_ProcessingDefinitionLoadedLocally Then
          If definitionTemp.ReleaseResources() = False Then result = False
          m_ProcessingDefinitionLoadedLocally = False
        End If
      End If

      If m_Task Is Nothing = False Then
        Dim taskTemp As clsDPTask = m_Task
        m_Task = Nothing
        ' only release task if it was created by work unit
        If m_TaskLoadedLocally Then
          If taskTemp.ReleaseResources = False Then result = False
          m_TaskLoadedLocally = False
        End If
      End If

    Catch ex As Exception
      result = False
    End Try

    Return result

  End Function

  Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
    Get
      Return clsDPObject.ObjectClassIDEnum.WorkUnit
    End Get
  End Property

  Public Overrides ReadOnly Property Object_ClassName() As String
    Get
      Return Object_ClassNameConst
    End Get
  End Property
  Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
    Get
      Return Object_ClassFriendlyNameConst
    End Get
  End Property

  ''' <summary>
  ''' Only includeTypeForEmail changes the result, by adding a "Work Unit: " prefix; the other two
  ''' arguments are not read.
  ''' </summary>
  Public Overloads Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
    Get
      Dim result As String = Me.ReportString
      If includeTypeForEmail Then
        result = "Work Unit: " & result
      End If
      Return result
    End Get
  End Property

  Public Overrides ReadOnly Property ReportString As String
    Get
      If m_DisplayName <> "" Then
        Return m_DisplayName
      Else
        Return "Work Unit #" & m_ID
      End If
    End Get
  End Property

  Public ReadOnly Property ComputerID() As Integer
    Get
      Return m_ComputerID
    End Get
  End Property

  Public ReadOnly Property Data() As clsDPProcessingData
    Get
      Return m_Data
    End Get
  End Property

  ''' <summary>
  ''' Pattern shared by the task-based properties below: Storage_LoadTask must succeed before m_Task
  ''' is read; otherwise a neutral default is returned.
  ''' </summary>
  Public ReadOnly Property DataAllocation(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.DataAllocation(connection)
      Else
        Return Nothing
      End If
    End Get
  End Property

  Public ReadOnly Property DisplayName() As String
    Get
      Return m_DisplayName
    End Get
  End Property

  Public ReadOnly Property ExperimentID(Optional useSourceTaskIfUnset As Boolean = False, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.ExperimentID(useSourceTaskIfUnset, connection)
      Else
        Return 0
      End If
    End Get
  End Property

  Public ReadOnly Property Importance(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.Importance
      Else
        Return 0
      End If
    End Get
  End Property

  ''' <summary>
  ''' Same pattern for the processing definition; the False argument is passed to each
  ''' Storage_LoadProcessingDefinition call in this class.
  ''' </summary>
  Public ReadOnly Property InternalProcessingType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition.InternalProcessingEnum
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        Return m_ProcessingDefinition.InternalProcessingType
      Else
        Return clsDPProcessingDefinition.InternalProcessingEnum.None
      End If
    End Get
  End Property

  Public ReadOnly Property IsInputProjection(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        Return m_ProcessingDefinition.IsInputProjection
      Else
        Return False
      End If
    End Get
  End Property

  Public ReadOnly Property IsNeuralPotential(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        Return m_ProcessingDefinition.IsNeuralPotential
      Else
        Return False
      End If
    End Get
  End Property

  ''' <summary>
  ''' True for every special type except None, including the accelerator types.
  ''' </summary>
  Public ReadOnly Property IsNeuralProcessing() As Boolean
    Get
      Return (m_SpecialProcessingType <> SpecialProcessingTypeEnum.None)
    End Get
  End Property

  Public ReadOnly Property IsPartialModel(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.IsPartialModel()
      Else
        Return False
      End If
    End Get
  End Property

  Public ReadOnly Property IsPartialModelCombiner(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        Return m_ProcessingDefinition.IsPartialModelCombiner()
      Else
        Return False
      End If
    End Get
  End Property

  ''' <summary>
  ''' Also True when the task cannot be loaded, because ExperimentID returns 0 in that case.
  ''' </summary>
  Public ReadOnly Property IsProjectProcessing(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      Return (ExperimentID(, connection:=connection) = 0)
    End Get
  End Property

  ''' <summary>
  ''' True for PNN networks or input projections; False when the definition cannot be loaded.
  ''' </summary>
  Public ReadOnly Property IsTrainingSetIncludingCrossVal(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        If m_ProcessingDefinition.InternalNeuralNetworkType = clsDPProcessingDefinition.InternalNeuralNetworkEnum.PNN OrElse
           Me.IsInputProjection(connection) Then
          Return True
        End If
      End If
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Without includePreActive only the Active accelerator type counts; with it, Preferred and
  ''' Loading count as well.
  ''' </summary>
  Public ReadOnly Property IsUsingAccelerator(Optional includePreActive As Boolean = False) As Boolean
    Get
      If includePreActive Then
        Return (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive OrElse _
                m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorPreferred OrElse _
                m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorLoading)
      Else
        Return (m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive)
      End If
    End Get
  End Property

  Public ReadOnly Property IsWaitingForHeavyCPUSection() As Boolean
    Get
      Return m_WaitingForHeavyCPUSection
    End Get
  End Property

  ''' <summary>
  ''' Returns the local time, which can be up to STATUS_DATABASE_UPDATE_DELAY_SECONDS newer than the
  ''' stored one.
  ''' </summary>
  Public ReadOnly Property LastStatusUpdate() As DateTime
    Get
      Return m_LastStatusUpdate_Local
    End Get
  End Property

  Public ReadOnly Property MaximumNumberOfInputs(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        Return m_ProcessingDefinition.MaximumNumberOfInputs
      Else
        Return 0
      End If
    End Get
  End Property

  Public ReadOnly Property MinimumNumberOfInputs(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        Return m_ProcessingDefinition.MinimumNumberOfInputs
      Else
        Return 0
      End If
    End Get
  End Property

  Public ReadOnly Property ModelPartialIndex(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.ModelPartialIndex
      Else
        Return 0
      End If
    End Get
  End Property

  ''' <summary>
  ''' Storage_InitializeData must prepare m_Data before the count is read; 0 means the data could
  ''' not be set up.
  ''' </summary>
  Public ReadOnly Property NumberOfDesired(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_InitializeData(False, connection) Then
        Return m_Data.NumberOfDesired
      Else
        Return 0
      End If
    End Get
  End Property

  Public ReadOnly Property NumberOfInputs(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_InitializeData(False, connection) Then
        Return m_Data.NumberOfInputs
      Else
        Return 0
      End If
    End Get
  End Property

  Public ReadOnly Property NumberOfOutputs(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.NumberOfOutputs
      Else
        Return 0
      End If
    End Get
  End Property

  ''' <summary>
  ''' Forwards every argument to the data object, adding IsTrainingSetIncludingCrossVal, which loads
  ''' the definition with the prescan connection.
  ''' </summary>
  Public ReadOnly Property NumberOfRows(Optional dataAllocationSet As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.All, _
                                        Optional prescanIfUnknown As Boolean = False, _
                                        Optional threadControllerForPrescan As clsDPThreadController = Nothing, _
                                        Optional connectionForPrescan As clsDPDatabaseConnectionWrapper = Nothing, _
                                        Optional overrideTrainingSetRows As Integer = 0 _
                                        ) As Integer
    Get
      If Storage_InitializeData(False, connectionForPrescan) Then
        Return m_Data.NumberOfRows(dataAllocationSet, prescanIfUnknown, threadControllerForPrescan, connectionForPrescan, IsTrainingSetIncludingCrossVal(connectionForPrescan), overrideTrainingSetRows)
      Else
        Return 0
      End If
    End Get
  End Property

  Public ReadOnly Property NumberOfWeights(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.NumberOfWeights(connection)
      Else
        Return 0
      End If
    End Get
  End Property

  ''' <summary>
  ''' valueIfNotAvailable is returned when the task cannot be loaded and is also passed on to the
  ''' task for names it lacks.
  ''' </summary>
  Public ReadOnly Property ParameterValue(parameterName As String, Optional valueIfNotAvailable As Double = 0.0#, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Double
    Get
      Dim result As Double = valueIfNotAvailable
      If Storage_LoadTask(connection) Then
        result = m_Task.ParameterValue(parameterName, valueIfNotAvailable)
      End If
      Return result
    End Get
  End Property

  Public ReadOnly Property PercentComplete() As Double
    Get
      Return m_PercentComplete_Local
    End Get
  End Property

  Public ReadOnly Property PredictionOffset(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.PredictionOffset
      Else
        Return 0
      End If
    End Get
  End Property

  ''' <summary>
  ''' Falls back to Preprocessing when the task cannot be loaded.
  ''' </summary>
  Public ReadOnly Property ProcessingClass(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPTask.ProcessingClassEnum
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.ProcessingClass
      Else
        Return clsDPTask.ProcessingClassEnum.Preprocessing
      End If
    End Get
  End Property

  Public ReadOnly Property ProcessingType(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPProcessingDefinition.ProcessingTypeEnum
    Get
      If Storage_LoadProcessingDefinition(False, connection) Then
        Return m_ProcessingDefinition.ProcessingType
      Else
        Return clsDPProcessingDefinition.ProcessingTypeEnum.Unset
      End If
    End Get
  End Property

  Public ReadOnly Property ProjectID(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.ProjectID
      Else
        Return 0
      End If
    End Get
  End Property

  Public ReadOnly Property SpecialProcessingType() As SpecialProcessingTypeEnum
    Get
      Return m_SpecialProcessingType
    End Get
  End Property
  ''' <summary>
  ''' Returns True at once when the value is unchanged. Otherwise the record lock is taken, the
  ''' value is set and persisted through HandleChange, and the lock is released in Finally even on
  ''' an exception. A failed lock leaves the field unchanged and returns False.
  ''' </summary>
  Public Function SetSpecialProcessingType(value As SpecialProcessingTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim result As Boolean = True

    If value <> m_SpecialProcessingType Then

      If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
        Try

          m_SpecialProcessingType = value
          HandleChange(connection)

        Catch ex As Exception
          result = False
        Finally
          Storage_ReleaseRecordLock(connection)
        End Try
      Else
        result = False
      End If

    End If

    GenerateFailMessage(result, System.Reflection.MethodBase.GetCurrentMethod, "", "")

    Return result

  End Function

  Public ReadOnly Property State() As WorkUnitStateEnum
    Get
      Return m_State
    End Get
  End Property
  ''' <summary>
  ''' Moves the unit to a new state, keeping progress, timestamps and accelerator type consistent,
  ''' saves it, and then tells the parent task when the unit reaches an end state. The requested
  ''' value may be rewritten by the retry rules first, so the final state can differ from value.
  ''' Returns False on an unhandled state, a save failure or a parent completion failure.
  ''' </summary>
  Public Function SetState(value As WorkUnitStateEnum, _
                           Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                           Optional failReason As String = "", _
                           Optional allowChangeFailToPending As Boolean = True) As Boolean

    Dim result As Boolean = True

    ' Retry rules, skipped when allowChangeFailToPending is False. A general error turns Failed or
    ' Invalidated into Pending without counting. Otherwise only Failed is retried: with
    ' m_FailCount 2 it becomes Pending, the reason gets " (count = 2)" and the count goes to 3.
    If (value = WorkUnitStateEnum.Failed) OrElse (value = WorkUnitStateEnum.Invalidated) Then
      If allowChangeFailToPending Then
        If (m_HaveLocalGeneralError OrElse Engine_HaveGeneralError()) Then
          failReason &= " (on general error)"
          value = WorkUnitStateEnum.Pending
        ElseIf (m_FailCount < MAX_FAIL_COUNT) AndAlso value = WorkUnitStateEnum.Failed Then
          failReason &= " (count = " & m_FailCount & ")"
          value = WorkUnitStateEnum.Pending
          m_FailCount = m_FailCount + 1
        End If
      End If
    End If

    ' changed any special types are reset to default (like being loaded as backup during the run)
    Dim promoteToParentTaskCompletion As Boolean = False
    ' When the state does not change, nothing is saved, no parent is notified and True is
    ' returned.
    If value <> m_State Then

      m_State = value

      ' Both timestamps move together, so the throttle in UpdatePercentComplete starts its
      ' five-second wait again from here.
      m_LastStatusUpdate_Database = Now()
      m_LastStatusUpdate_Local = Now()

      Select Case m_State

        Case WorkUnitStateEnum.Completed
          m_PercentComplete_Database = 100
          m_PercentComplete_Local = 100
          promoteToParentTaskCompletion = True

        Case WorkUnitStateEnum.Failed
          If m_FailCount > 0 Then
            ' Reached only when the fail count has reached MAX_FAIL_COUNT or retries were
            ' disabled, so the message reports how many retries went before.
            failReason &= " (" & m_FailCount & " times)"
          End If
          GenerateMessage("Setting work unit state to failed: " & failReason, clsDPMessage.MessageSeverity.Severity_Warning, True)
          ' The local progress reached before the failure is kept in the database for Failed and
          ' Invalidated.
          m_PercentComplete_Database = m_PercentComplete_Local
          promoteToParentTaskCompletion = True

        Case WorkUnitStateEnum.Invalidated
          GenerateMessage("Setting work unit state to invalidated: " & failReason, clsDPMessage.MessageSeverity.Severity_Warning, True)
          m_PercentComplete_Database = m_PercentComplete_Local
          promoteToParentTaskCompletion = True

        Case WorkUnitStateEnum.Pending
          If failReason <> "" Then
            GenerateMessage("Reseting task to pending: " & failReason, clsDPMessage.MessageSeverity.Severity_Info, True)
          End If
          m_PercentComplete_Database = 0
          m_PercentComplete_Local = 0

          ' A return to Pending puts the Active, Loading and Completed accelerator types back to
          ' Preferred; the other types stay as they are.
          If m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorActive OrElse _
             m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorLoading OrElse _
             m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorCompleted Then
            m_SpecialProcessingType = SpecialProcessingTypeEnum.Neural_AcceleratorPreferred
          End If

        Case WorkUnitStateEnum.Running
          m_ComputerID = MyComputerID()

          m_PercentComplete_Database = 0
          m_PercentComplete_Local = 0

          If m_TaskID > 0 Then
            ' only try to load parent task if the task is not a builtin neural function
            ' also a task loaded by the work unit is not owned by the work unit and its
            ' status should not be changed
            If Storage_LoadTask(connection) Then
              ' Database time is used for the task's start time, and only a task that has no start
              ' time yet is changed.
              m_Task.SetProcessingStartTimeIfUnset(g_DBAccess.GetDatabaseTime(connection, False), connection)
            End If
          End If

        ' Any other target, such as Unset, has already been assigned to m_State and is still saved
        ' below, but the call returns False.
        Case Else
          result = False
      End Select

      ' Saves the new state before any parent notification; a False here also skips the
      ' notification.
      If HandleChange(connection) = False Then result = False

      ' to avoid parent task receiving partially invalidated change notification prior to
      ' work unit state (above), must handle here after the work unit state is set
      If result Then
        If promoteToParentTaskCompletion Then
          If m_TaskID > 0 Then
            ' only try to load parent task if the task is not a builtin neural function
            ' also a task loaded by the work unit is not owned by the work unit and its
            ' status should not be changed
            If Storage_LoadTask(connection) Then
              ' do NOT force a resend of parent task complete notifications
              ' also handles task completion releasing memory resources if needed
              ' note that if this fails the failure will be propagated back to the work unit 
              '  (its state set to failed after if we succeeded).
              ' Failure is indicated by return result of False.
              If m_Task.HandleWorkUnitCompletion(connection) = False Then
                result = False
                ' set failure if successful before
                If (m_State = WorkUnitStateEnum.Completed) Then
                  GenerateMessage("Setting work unit to failed on completion error.", clsDPMessage.MessageSeverity.Severity_Warning, True)
                  ' This call goes through the retry rules again, so with fewer than
                  ' MAX_FAIL_COUNT failures the unit ends Pending with one more failure counted,
                  ' not Failed.
                  SetState(WorkUnitStateEnum.Failed, connection, "", True)
                End If
              End If
            Else
              ' A parent task that cannot be loaded makes the call return False, but the new state
              ' has already been saved.
              result = False
            End If
          End If
        End If
      End If

    End If

    Return result

  End Function

  ''' <summary>
  ''' Builds the subtask suffix for neural units from the task's data allocation. With leave-n-out
  ''' over 5 segments, segment 2 gives "Segment 2/5" and a segment index of 6 gives "Full Model".
  ''' With 3 passes per iteration, pass 1 gives "Segment 2/5, Pass 1/3". Expects DataAllocation to
  ''' return an object whenever the unit is neural.
  ''' </summary>
  Public ReadOnly Property SubtaskName(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get
      Dim result As String = ""
      If IsNeuralProcessing Then
        ' check for leave n out here for different messages for each segment leave
        Dim da As clsDPDataAllocation = DataAllocation(connection)
        ' The allocation is first set to this unit's subtask number, and the segment and pass
        ' lookups below then answer for this subtask.
        da.SetSubtaskNumber(Me.m_SubtaskNumber)
        If da.AllocationType = clsDPDataAllocation.AllocationTypeEnum.LeaveNOut Then
          If da.LeaveNOutSegmentForSubtaskNumber(0) > da.LeaveNOutSegments Then
            result = "Full Model"
          Else
            result = "Segment " & da.LeaveNOutSegmentForSubtaskNumber(0) & "/" & da.LeaveNOutSegments
          End If
        End If
        If da.TrainingPassesPerIteration > 1 Then
          If result <> "" Then result &= ", "
          result &= "Pass " & da.TrainingPassForSubtaskNumber(0) & "/" & da.TrainingPassesPerIteration
        End If
      End If
      Return result
    End Get
  End Property

  Public ReadOnly Property SubtaskNumber() As Integer
    Get
      Return m_SubtaskNumber
    End Get
  End Property

  Public ReadOnly Property TaskID() As Integer
    Get
      Return m_TaskID
    End Get
  End Property

  ''' <summary>
  ''' The project and experiment lines, each ending in vbCrLf, appear only when the task loads and
  ''' the name is not empty; the Task line is always present.
  ''' </summary>
  Public ReadOnly Property ToolTip(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get
      Dim result As String = ""
      If Storage_LoadTask(connection) Then
        If m_Task.ProjectName(connection) <> "" Then
          result &= "Project: " & m_Task.ProjectName(connection) & vbCrLf
        End If
        If m_Task.ExperimentName(connection) <> "" Then
          result &= "Experiment: " & m_Task.ExperimentName(connection) & vbCrLf
        End If
      End If
      result &= "Task: " & m_DisplayName
      Return result
    End Get
  End Property

  ''' <summary>
  ''' NONE unless the definition is an internal function; the internal type then picks the algorithm
  ''' through InputProjectionAlgorithmForInternalID.
  ''' </summary>
  Public Function InputProjectionAlgorithm(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As JALDATIX.DimensionReduction.ProjectionAlgorithmType
    Dim result As JALDATIX.DimensionReduction.ProjectionAlgorithmType = JALDATIX.DimensionReduction.ProjectionAlgorithmType.NONE
    If Me.ProcessingType(connection) = clsDPProcessingDefinition.ProcessingTypeEnum.Function_Internal Then
      result = InputProjectionAlgorithmForInternalID(Me.InternalProcessingType(connection))
    End If
    Return result
  End Function

  ''' <summary>
  ''' Rescales a subfunction's own progress into this unit's band: offset 0.5, size 0.4 and percent
  ''' 0.5 report 0.5 + 0.5 * 0.4 = 0.7. Uses the default connection.
  ''' </summary>
  Protected Function UpdatePercentCompleteFromSubfunction(percent As Double) As Boolean
    Return UpdatePercentComplete(m_SubfunctionProgressOffset + percent * m_SubfunctionProgressSize)
  End Function

  ''' <summary>
  ''' Records progress locally on every call while Running and g_DBAccess exists, but writes it to
  ''' the database only when the throttle interval has passed. Returns False when not Running, when
  ''' the lock cannot be taken, or when the state changes or the save fails during the write.
  ''' </summary>
  Protected Function UpdatePercentComplete(percent As Double, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

    Dim result As Boolean = True
    Dim errorMessage As String = ""

    If m_State = WorkUnitStateEnum.Running AndAlso Not g_DBAccess Is Nothing Then
      m_LastStatusUpdate_Local = g_DBAccess.GetDatabaseTime(connection, False)

      If percent <> m_PercentComplete_Local Then m_PercentComplete_Local = percent

      ' Strictly greater: after the last database write, an update 6 seconds later is written, and
      ' one exactly 5 seconds later is only kept locally.
      If (m_LastStatusUpdate_Local - m_LastStatusUpdate_Database).TotalSeconds > STATUS_DATABASE_UPDATE_DELAY_SECONDS Then
        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
          Try
            ' The state is checked again after the lock call; if it is no longer Running, nothing
            ' is written and the new state is named in the error text.
            If m_State = WorkUnitStateEnum.Running Then
              m_PercentComplete_Database = m_PercentComplete_Local
              m_LastStatusUpdate_Database = m_LastStatusUpdate_Local
              result = HandleChange(connection)
              If result = False Then
                errorMessage = "HandleChange failed."
              End If
            Else
              result = False
              errorMessage = "Work unit state changed to " & WorkUnitStateEnumString(m_State) & "."
            End If

          Catch ex As Exception
            result = False
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "", "")
          Finally
            Storage_ReleaseRecordLock(connection)
          End Try
        Else
          result = False
          errorMessage = "Could not obtain record lock."
        End If
      End If
    Else
      result = False
      errorMessage = "State is " & WorkUnitStateEnumString(m_State)
    End If

    ' Passes result and errorMessage to GenerateFailMessage, skipped when g_DBAccess is Nothing.
    If Not g_DBAccess Is Nothing Then
      GenerateFailMessage(result, "WorkUnit.UpdatePercentComplete", errorMessage, "")
    End If

    Return result

  End Function

End Class
