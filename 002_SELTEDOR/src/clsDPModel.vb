' Represents one stored model record in the Models table, linked to a task, an experiment and a
' project, and holds lazily loaded copies of related objects, its statistics sets and its inputs.
' The task-based constructor copies IDs and counts from the task, picks a local model number and a
' default display name, then stores the record and creates its statistics sets. Each method that
' changes a stored value follows the same order: lock and refresh the record, change the field,
' persist it through HandleChange, and release the lock in a Finally block. Cached related objects
' are dropped by ReleaseResources, which releases only those this model loaded itself, and by
' Clear, which only drops the references. The s_ constants give the field names for the stored
' values.
Partial Friend Class clsDPModel
  Inherits clsDPObject

  ''' <summary>
  ''' Entries at the same position pair a short state code with its display text; both arrays hold
  ''' six entries.
  ''' </summary>
  Public Shared ModelStateEnumString_Brief() As String = {"EPP", "EPC", "PPP", "PPC", "GC", "PPX"}
  Public Shared ModelStateEnumString_Display() As String = {"Pending", "Completed", "Project Processing", "Project Ready", "Released", "Project Deferred"}

  ''' <summary>
  ''' Returned by Object_ClassName and Object_ClassFriendlyName; the friendly name also prefixes the
  ''' message text when includeTypeForEmail is set.
  ''' </summary>
  Public Const Object_ClassNameConst As String = "clsDPModel"
  Public Const Object_ClassFriendlyNameConst As String = "Model"
  Public Const Storage_TableNameConst As String = "Models"
  Public Const DEFER_PROJECT_PROCESSING_MINUTES As Integer = 5

  ''' <summary>
  ''' Sentinels at the two ends of the Double range, so neither can match an ordinary finite value.
  ''' </summary>
  Public Const PARENT_MODEL_UNSET As Double = Double.MinValue
  Public Const PARENT_MODEL_NO_PARENT As Double = Double.MaxValue
  Public Const OVERVIEW_MODELS As Integer = 20
  Public Const GARBAGE_COLLECTION_DEFER_MINUTES As Integer = 5

  Protected m_DisplayName As String
  Protected m_SubtaskNumber As Integer
  Protected m_TaskID As Integer
  Protected m_ExperimentID As Integer
  Protected m_ProjectID As Integer
  Protected m_ModelScope As clsDPModel.ModelScopeEnum
  Protected m_ModelType As clsDPModel.ModelTypeEnum
  Protected m_State As clsDPModel.ModelStateEnum
  ''' <summary>
  ''' 1-based index of the one desired output a partial model covers, or 0 when the model covers all
  ''' outputs; ConfusionMatrixLabel subtracts 1 from it to index the encoding values.
  ''' </summary>
  Protected m_PartialIndex As Integer
  Protected m_PromotionState As clsDPModel.PromotionStateEnum
  Protected m_PromotionTime As DateTime
  ''' <summary>
  ''' 0 for non-classification projects; for classification it is 2 when there is a single desired
  ''' output, otherwise the number of desired outputs.
  ''' </summary>
  Protected m_NumberOfClasses As Integer
  Protected m_NumberOfOutputs As Integer
  Protected m_NumberOfWeights As Integer
  Protected m_TrainingEpochOfBest As Integer
  Protected m_TrainingEpochs As Integer
  Protected m_TrainingSeconds As Integer
  ''' <summary>
  ''' Set from the database clock by SetLastGarbageCollectionCheck.
  ''' </summary>
  Protected m_LastGarbageCollectionCheck As Date
  Protected m_ExperimentScore As Double
  Protected m_ExperimentScoreBasisString As String
  Protected m_ExperimentScoreProcessingSeconds As Integer
  Protected m_ProjectScore As Double
  Protected m_ProjectScoreBasisString As String
  Protected m_LocalModelNumber As Integer
  Protected m_IsBestExperimentScoreForPartialIndex As Boolean

  ''' <summary>
  ''' Sized to four slots (indices 0 to 3) by every constructor; ReleaseResources walks the same
  ''' range.
  ''' </summary>
  Protected m_Statistics() As clsDPModelStatistics
  Protected m_Inputs As List(Of clsDPModelInput)
  Protected m_Project As clsDPProject
  Protected m_Task As clsDPTask

  Protected m_ModelWeights As clsDPModelWeights
  Protected m_RawProjectColumnsRequired As List(Of clsDPProjectColumn)
  Protected m_Experiment As clsDPExperiment
  Protected m_Data As clsDPProcessingData
  Protected m_ProductionDefinition As clsDPProductionDefinition
  Protected m_DesiredUnaryEncodingValues As List(Of String)

  ''' <summary>
  ''' True only when this model loaded the matching object itself and so must release it. Objects
  ''' borrowed from the source task in the constructor leave these False, so ReleaseResources only
  ''' drops the reference.
  ''' </summary>
  Protected m_ExperimentLoadedLocally As Boolean
  Protected m_ProjectLoadedLocally As Boolean
  Protected m_TaskLoadedLocally As Boolean

  Public Sub New()
    MyBase.New(False)

    ' ReDim with upper bound 3 gives four statistics slots, indices 0 to 3.
    ReDim m_Statistics(3)
  End Sub
  ''' <summary>
  ''' Builds the model from a stored row rather than creating a new record.
  ''' </summary>
  Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
    MyBase.New(False)

    ReDim m_Statistics(3)

    Storage_Reload(dataWrapper, "")
  End Sub
  ''' <summary>
  ''' Creates and stores a new model for sourceTask. Failure to get a local model number or a
  ''' display name marks the object invalid and nothing is stored.
  ''' </summary>
  Public Sub New(ByVal sourceTask As clsDPTask, ByVal modelType As clsDPModel.ModelTypeEnum, Optional ByVal subtaskNumber As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
    MyBase.New(False)

    ReDim m_Statistics(3)

    ' Starts True and is cleared when a step fails, so True here means both setup steps succeeded.
    Dim localHasErrors As Boolean = True

    m_TaskID = sourceTask.ID
    m_Task = sourceTask
    m_SubtaskNumber = subtaskNumber

    m_ExperimentID = sourceTask.ExperimentID(False, Nothing)
    ' Experiment and project are taken only if the task already has them loaded; they are
    ' borrowed, so the LoadedLocally flags stay False.
    m_Experiment = sourceTask.ExperimentIfLoaded

    m_ProjectID = sourceTask.ProjectID
    m_Project = sourceTask.ProjectIfLoaded

    m_ModelType = modelType

    ' A positive partial index on the task makes this a single-output model, e.g.
    ' ModelPartialIndex 3 gives scope PartialOutputs with partial index 3; otherwise it covers all
    ' outputs with index 0.
    If sourceTask.ModelPartialIndex > 0 Then
      m_PartialIndex = sourceTask.ModelPartialIndex
      m_ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs
    Else
      m_PartialIndex = 0
      m_ModelScope = clsDPModel.ModelScopeEnum.AllOutputs
    End If

    ' A classification task with one desired output is treated as two classes (true and false);
    ' with 4 desired outputs it gets 4 classes.
    If sourceTask.ProjectType(Nothing) = clsDPProject.ProjectTypeEnum.Classification Then
      If sourceTask.NumberOfDesired(Nothing) = 1 Then
        m_NumberOfClasses = 2
      Else
        m_NumberOfClasses = sourceTask.NumberOfDesired(connection)
      End If
    Else
      m_NumberOfClasses = 0
    End If

    m_NumberOfOutputs = sourceTask.NumberOfDesired(connection)
    m_NumberOfWeights = sourceTask.NumberOfWeights(connection)

    ' The local model number must be set first because SetDisplayNameToDefault embeds it.
    ' SetLocalModelNumber may also set a provisional name, which the default name then replaces.
    If Not SetLocalModelNumber(connection) Then localHasErrors = False
    If Not SetDisplayNameToDefault(connection, False) Then localHasErrors = False

    If localHasErrors Then
      ' Statistics sets are generated only after the record has been added successfully.
      If Storage_Add(connection, "") Then
        GenerateStatisticsSets(connection)
      End If
    Else
      m_IsValid = False
    End If
  End Sub

  ''' <summary>
  ''' Resets every stored field to its default and drops cached objects without calling
  ''' ReleaseResources on them. The date #12/30/1899# acts as the unset date. Resetting the parent
  ''' model state to NotAccessed makes ImprovementFromParentModel compute again on its next call.
  ''' </summary>
  Public Overrides Function Clear() As Boolean
    Dim result As Boolean

    Dim hasErrors As Boolean = Not Clear_Object()
    m_DisplayName = ""
    m_SubtaskNumber = 0
    m_TaskID = 0
    m_ExperimentID = 0
    m_ProjectID = 0
    m_ModelScope = ModelScopeEnum.Unset
    m_ModelType = ModelTypeEnum.Unset
    m_State = ModelStateEnum.ExperimentProcessingPending
    m_PartialIndex = 0
    m_PromotionState = PromotionStateEnum.NotPromoted
    m_PromotionTime = #12/30/1899#
    m_NumberOfClasses = 0
    m_NumberOfOutputs = 0
    m_NumberOfWeights = 0
    m_LocalModelNumber = 0
    m_LastGarbageCollectionCheck = #12/30/1899#
    m_ExperimentScore = 0.0
    m_ExperimentScoreBasisString = ""
    m_ExperimentScoreProcessingSeconds = 0
    m_ProjectScore = 0.0
    m_ProjectScoreBasisString = ""
    m_IsBestExperimentScoreForPartialIndex = False
    m_Inputs = Nothing
    m_Data = Nothing
    m_Project = Nothing
    m_Experiment = Nothing
    m_Task = Nothing
    m_RawProjectColumnsRequired = Nothing
    m_ProductionDefinition = Nothing
    m_DesiredUnaryEncodingValues = Nothing
    m_ImprovementFromParentModel = 0.0
    m_ParentModelState = ParentModelStateEnum.NotAccessed
    m_ModelWeights = Nothing
    m_ExperimentLoadedLocally = False
    m_ProjectLoadedLocally = False
    m_TaskLoadedLocally = False

    result = Not hasErrors
    Return result
  End Function

  ''' <summary>
  ''' Drops each cached object and releases it, collecting failures into one Boolean result. Each
  ''' field is cleared before its object is released, so the field is already empty if the release
  ''' fails or throws. An exception stops the walk, leaving the later items untouched, and makes the
  ''' result False.
  ''' </summary>
  Public Overrides Function ReleaseResources() As Boolean
    Dim result As Boolean

    Dim hasErrors As Boolean = Not MyBase.ReleaseResources

    Try

      If m_Data IsNot Nothing Then
        Dim data As clsDPProcessingData = m_Data
        m_Data = Nothing
        If Not data.ReleaseResources(Me) Then hasErrors = True
      End If

      ' The experiment, project and task are released only when this model loaded them itself;
      ' borrowed ones are just dereferenced.
      If m_Experiment IsNot Nothing Then
        Dim experiment As clsDPExperiment = m_Experiment
        m_Experiment = Nothing
        If m_ExperimentLoadedLocally Then
          If Not experiment.ReleaseResources Then hasErrors = True
          m_ExperimentLoadedLocally = False
        End If
      End If

      If m_ModelWeights IsNot Nothing Then
        Dim modelWeights As clsDPModelWeights = m_ModelWeights
        m_ModelWeights = Nothing
        If Not modelWeights.ReleaseResources Then hasErrors = True
      End If

      If m_ProductionDefinition IsNot Nothing Then
        Dim productionDefinition As clsDPProductionDefinition = m_ProductionDefinition
        m_ProductionDefinition = Nothing
        If Not productionDefinition.ReleaseResources Then hasErrors = True
      End If

      If m_Project IsNot Nothing Then
        Dim project As clsDPProject = m_Project
        m_Project = Nothing
        If m_ProjectLoadedLocally Then
          If Not project.ReleaseResources Then hasErrors = True
          m_ProjectLoadedLocally = False
        End If
      End If

      If m_Task IsNot Nothing Then
        Dim task As clsDPTask = m_Task
        m_Task = Nothing
        If m_TaskLoadedLocally Then
          If Not task.ReleaseResources Then hasErrors = True
          m_TaskLoadedLocally = False
        End If
      End If

      If m_Inputs IsNot Nothing Then
        For Each modelInput As clsDPModelInput In m_Inputs
          If Not modelInput.ReleaseResources Then hasErrors = True
        Next
        m_Inputs = Nothing
      End If

      ' Walks the statistics slots from the Training member up to index 3, releasing and clearing
      ' each one that is filled.
      For dataAllocation As clsDPDataAllocation.DataAllocationSetEnum = clsDPDataAllocation.DataAllocationSetEnum.Training To CType(3, clsDPDataAllocation.DataAllocationSetEnum)
        If m_Statistics(dataAllocation) IsNot Nothing Then
          If Not m_Statistics(dataAllocation).ReleaseResources() Then hasErrors = True
          m_Statistics(dataAllocation) = Nothing
        End If
      Next

    Catch ex As Exception
      hasErrors = True
    End Try

    result = Not hasErrors
    Return result
  End Function


  Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
    Get
      Dim result As clsDPObject.ObjectClassIDEnum

      result = ObjectClassIDEnum.Model

      Return result
    End Get
  End Property
  Public Overrides ReadOnly Property Object_ClassName() As String
    Get
      Dim result As String

      result = Object_ClassNameConst

      Return result
    End Get
  End Property
  Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
    Get
      Dim result As String

      result = Object_ClassFriendlyNameConst

      Return result
    End Get
  End Property

  ''' <summary>
  ''' Only includeTypeForEmail changes the result, e.g. "Model: Model #4 - ..."; useShortName and
  ''' includeParents do not affect it.
  ''' </summary>
  Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
    Get
      Dim result As String

      result = m_DisplayName
      If includeTypeForEmail Then
        result = Object_ClassFriendlyNameConst & ": " & result
      End If

      Return result
    End Get
  End Property
  Public Overrides ReadOnly Property ReportString() As String
    Get
      Return m_DisplayName
    End Get
  End Property


  ''' <summary>
  ''' Builds a short row or column label for a confusion matrix. Example for a partial model with
  ''' partial index 2 and encoding values {Cat, Dog, Bird}: usedIndex is 1 for every index, so index
  ''' 0 gives "Dog" and index 1 gives "Not Dog". Example for a two-class model with one encoding
  ''' value X: index 0 gives X and index 1 gives "Not X". With no encoding values, it gives "True"
  ''' and "False".
  ''' </summary>
  Public ReadOnly Property ConfusionMatrixLabel(ByVal index As Integer, ByVal forDesired As Boolean, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal forDuplicateCheck As Boolean = False) As String
    Get

      Dim result As String

      result = ""

      Dim usedIndex As Integer = index

      If m_PartialIndex > 0 Then
        usedIndex = m_PartialIndex - 1

      End If

      ' The encoding values are fetched once per model and cached; if the lookup returns Nothing,
      ' it is repeated on the next call.
      Dim encodingValues As List(Of String) = m_DesiredUnaryEncodingValues
      If encodingValues Is Nothing Then
        m_DesiredUnaryEncodingValues = Database_ProjectDesiredUnaryEncodingValues(m_ProjectID, connection)
        encodingValues = m_DesiredUnaryEncodingValues

      End If

      If encodingValues IsNot Nothing AndAlso usedIndex < encodingValues.Count Then
        result = encodingValues.Item(usedIndex)

      ElseIf m_NumberOfClasses = 2 Then
        If index = 0 Then
          result = "True"

        ElseIf encodingValues IsNot Nothing AndAlso encodingValues.Count = 1 Then
          result = "Not " & encodingValues(0)

        Else
          result = "False"

        End If

      End If

      If m_PartialIndex > 0 AndAlso index > 0 Then
        result = "Not " & result

      End If

      ' When nothing matched, the label falls back to a 1-based number, e.g. index 2 gives "Des
      ' #3" for desired or "Out #3" for output.
      If result = "" Then
        If forDesired Then
          result = "Des #" & (index + 1).ToString

        Else
          result = "Out #" & (index + 1).ToString

        End If

      End If

      ' Labels over 10 characters keep the first 8 plus "..", e.g. "Not Elephant" (12 characters)
      ' becomes "Not Elep..".
      If result.Length > 10 Then
        result = result.Substring(0, 8) & ".."
      End If

      ' Compares the label with the labels of the other classes. Those labels are computed with
      ' forDuplicateCheck True, which stops the recursion after one level. If two labels truncate
      ' to the same text, each gets its own 1-based suffix, e.g. "Category..#2".
      If Not forDuplicateCheck Then
        Dim foundDuplicate As Boolean = False
        For classNum As Integer = 0 To m_NumberOfClasses - 1
          If classNum <> index Then
            If result = ConfusionMatrixLabel(classNum, forDesired, connection, True) Then
              foundDuplicate = True
              Exit For
            End If
          End If
        Next
        If foundDuplicate Then
          result += "#" & (index + 1).ToString
        End If
      End If

      Return result
    End Get

  End Property
  ''' <summary>
  ''' Calls the same loader as HasProductionDefinition but with different second and fourth
  ''' arguments. wasNewDefinitionCreated is reset to False first and then filled in by that loader.
  ''' </summary>
  Public Function CreateProductionDefinition(Optional useProjectWeights As Boolean = True, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef wasNewDefinitionCreated As Boolean = False) As Boolean
    Dim result As Boolean

    Dim hasErrors As Boolean = False

    wasNewDefinitionCreated = False

    If Not Storage_LoadProductionDefinition(useProjectWeights, True, connection, False, False, wasNewDefinitionCreated) Then hasErrors = True

    result = Not hasErrors
    Return result
  End Function
  Public ReadOnly Property Data() As clsDPProcessingData
    Get
      Return m_Data
    End Get
  End Property
  Public ReadOnly Property DisplayName() As String
    Get
      Return m_DisplayName
    End Get
  End Property

  ''' <summary>
  ''' Builds the default display name while holding the record lock; the lock is released in Finally
  ''' even after an exception. For a neural task the name takes a form such as "Desired #2, Model #5
  ''' (1) - &lt;topology&gt;(v1,v2) w/ 3 inputs (Evolving Model #4)". For other tasks it lists the
  ''' local model numbers of the input columns, e.g. "Model #7 - Combine #2,#3". With
  ''' deferHandleChange set, the new name is not persisted here and the caller must persist it.
  ''' </summary>
  Protected Function SetDisplayNameToDefault(ByVal Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal deferHandleChange As Boolean = False) As Boolean
    Dim result As Boolean

    Dim hasErrors As Boolean = False

    If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
      Try

        If Storage_LoadTask(connection) Then
          If m_Task.IsNeuralProcessing(Nothing) Then
            If m_ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs Then
              m_DisplayName = "Desired #" & m_PartialIndex & ", Model #" & m_LocalModelNumber
            Else
              m_DisplayName = "Model #" & m_LocalModelNumber
            End If

            If m_SubtaskNumber > 0 Then
              m_DisplayName &= " (" & m_SubtaskNumber & ")"
            End If

            m_DisplayName &= " - " & TopologyName(True, connection)

            ' Serves both as the first-parameter flag, deciding between "(" and ",", and as the
            ' count that decides whether ")" is added.
            Dim firstDisplayedTaskParameter As Integer
            firstDisplayedTaskParameter = 0

            For Each parameter As clsDPTaskParameter In TopologyParameters(connection)
              If ParameterCanBeEvolved(parameter, connection, False) Then
                If firstDisplayedTaskParameter = 0 Then
                  m_DisplayName &= "("
                Else
                  m_DisplayName &= ","
                End If
                m_DisplayName &= parameter.DisplayValue(Nothing)
                firstDisplayedTaskParameter += 1

              End If
            Next

            If firstDisplayedTaskParameter > 0 Then
              m_DisplayName &= ")"
            End If

            ' Inputs returns an empty list on a failed load, so the count is simply 0 and no input
            ' text is added.
            Dim inputCount As Integer = Inputs(connection).Count

            If inputCount > 0 Then
              m_DisplayName &= " w/ " & inputCount & " input"
              If inputCount > 1 Then
                m_DisplayName &= "s"
              End If
            End If

            ' A source task marks an evolved model and names the parent's local number; if no
            ' parent model is found, nothing is added.
            If m_Task.SourceTaskID > 0 Then
              Dim sourceModel As clsDPModel = Database_ModelForTaskID(m_Task.SourceTaskID, 0, connection)
              If sourceModel IsNot Nothing Then
                m_DisplayName &= " (Evolving Model #" & sourceModel.LocalModelNumber & ")"
              End If
            ElseIf m_Task.SpecialCaseType = clsDPTask.SpecialCaseTypeEnum.ForceTryInputs Then
              m_DisplayName &= " (Base Model)"
            End If

          Else
            m_DisplayName = ""
            ' Columns with local model number 0 are skipped, so no empty "#0" entries appear.
            For Each column As clsDPTaskColumn In m_Task.InputColumns(Nothing)
              Dim columnLocalModelNumber As Integer = column.LocalModelNumber(connection)
              If columnLocalModelNumber > 0 Then
                If m_DisplayName <> "" Then
                  m_DisplayName &= ","
                End If
                m_DisplayName &= "#" & columnLocalModelNumber.ToString
              End If
            Next
            m_DisplayName = "Model #" & m_LocalModelNumber & " - Combine " & m_DisplayName
          End If

          If Not deferHandleChange Then
            If Not HandleChange(connection) Then hasErrors = True
          End If

        Else
          hasErrors = True
        End If

      Catch ex As Exception
        hasErrors = True
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try
    Else
      hasErrors = True
    End If

    result = Not hasErrors
    Return result
  End Function

  Public ReadOnly Property ExperimentID() As Integer
    Get
      Return m_ExperimentID
    End Get
  End Property

  ''' <summary>
  ''' Returns an empty string when the experiment cannot be loaded.
  ''' </summary>
  Public ReadOnly Property ExperimentName(ByVal Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get

      If Storage_LoadExperiment(False, connection) Then
        Return m_Experiment.Name
      End If

      Return ""
    End Get
  End Property


  Public ReadOnly Property ExperimentScore() As Double
    Get
      Return m_ExperimentScore
    End Get
  End Property
  Public ReadOnly Property ExperimentScoreBasisString() As String
    Get
      Return m_ExperimentScoreBasisString
    End Get
  End Property
  Public ReadOnly Property ExperimentScoreProcessingSeconds() As Integer
    Get
      Return m_ExperimentScoreProcessingSeconds
    End Get
  End Property

  ''' <summary>
  ''' Reports whether the production definition loader succeeds when called with the second argument
  ''' False, unlike CreateProductionDefinition.
  ''' </summary>
  Public ReadOnly Property HasProductionDefinition(Optional ByVal useProjectWeights As Boolean = True, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
    Get

      Dim loadSucceeded As Boolean
      loadSucceeded = Storage_LoadProductionDefinition(useProjectWeights, False, connection, True, False, False)

      If loadSucceeded Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property


  ''' <summary>
  ''' Cached result and load state for ImprovementFromParentModel; Clear resets them to 0 and
  ''' NotAccessed.
  ''' </summary>
  Protected m_ImprovementFromParentModel As Double
  Protected m_ParentModelState As clsDPModel.ParentModelStateEnum
  ''' <summary>
  ''' Returns this model's experiment score minus the parent model's, e.g. 0.82 - 0.78 = 0.04. It is
  ''' computed only while the state is NotAccessed. If the task cannot be loaded, or the parent
  ''' model is not found, the state stays NotAccessed: 0 is returned and the lookup runs again next
  ''' time. With no source task, the state becomes NoParentModel and 0 is kept. haveParentModel is
  ''' True only after a parent model has been loaded.
  ''' </summary>
  Public Function ImprovementFromParentModel(Optional ByRef haveParentModel As Boolean = False, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

    Dim result As Double

    If m_ParentModelState = ParentModelStateEnum.NotAccessed Then
      m_ImprovementFromParentModel = 0.0

      If Storage_LoadTask(connection) Then
        If m_Task.SourceTaskID > 0 Then
          Dim sourceModel As clsDPModel = Database_ModelForTaskID(m_Task.SourceTaskID, 0, connection)
          If sourceModel IsNot Nothing Then
            m_ImprovementFromParentModel = m_ExperimentScore - sourceModel.ExperimentScore
            m_ParentModelState = ParentModelStateEnum.Loaded
          End If
        Else
          m_ParentModelState = ParentModelStateEnum.NoParentModel
        End If
      End If
    End If

    result = m_ImprovementFromParentModel

    haveParentModel = (m_ParentModelState = ParentModelStateEnum.Loaded)

    Return result
  End Function
  ''' <summary>
  ''' A linear scan over the inputs; returns False when the inputs cannot be loaded.
  ''' </summary>
  Public ReadOnly Property IncludesInput(ByVal experimentColumnID As Integer, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      Dim result As Boolean

      result = False

      If Storage_LoadInputs(connection) Then
        For Each modelInput As clsDPModelInput In m_Inputs
          If modelInput.ExperimentColumnID = experimentColumnID Then
            result = True
            Exit For
          End If
        Next
      End If

      Return result
    End Get
  End Property
  ''' <summary>
  ''' Returns the cached list itself, so changes made by a caller affect this model. On a failed
  ''' load it returns a new empty list, so callers can read Count without checking for Nothing.
  ''' </summary>
  Public ReadOnly Property Inputs(ByVal Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As List(Of clsDPModelInput)
    Get
      If Storage_LoadInputs(connection) Then
        Return m_Inputs
      End If

      Return New List(Of clsDPModelInput)
    End Get
  End Property
  ''' <summary>
  ''' Always False for a model with no experiment ID; otherwise True only when the experiment names
  ''' this model's ID as its best model.
  ''' </summary>
  Public ReadOnly Property HasBestExperimentScoreForExperiment(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get

      Dim result As Boolean = False

      If m_ExperimentID > 0 Then
        If Storage_LoadExperiment(False, connection) Then
          result = (m_ID = m_Experiment.BestModelID(Nothing))
        End If
      End If

      Return result
    End Get
  End Property
  Public ReadOnly Property HasBestExperimentScoreForPartialIndex() As Boolean
    Get
      Return m_IsBestExperimentScoreForPartialIndex
    End Get
  End Property
  ''' <summary>
  ''' The new value is compared after the lock refresh, so it is checked against the stored value;
  ''' HandleChange runs only when the value changes.
  ''' </summary>
  Public Function SetIsBestExperimentScoreForPartialIndex(ByVal newValue As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim result As Boolean

    Dim hasErrors As Boolean = False

    If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
      Try
        If newValue <> m_IsBestExperimentScoreForPartialIndex Then
          m_IsBestExperimentScoreForPartialIndex = newValue
          hasErrors = Not HandleChange(connection)
        End If

      Catch ex As Exception
        hasErrors = True
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try
    Else
      hasErrors = True
    End If

    result = Not hasErrors
    Return result
  End Function
  Public ReadOnly Property IsTrainingSetIncludingCrossVal(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Get
      If Storage_LoadTask(connection) Then
        Return m_Task.IsTrainingSetIncludingCrossVal(connection)
      End If

      Return False
    End Get
  End Property
  Public ReadOnly Property LastGarbageCollectionCheck() As DateTime
    Get
      Return m_LastGarbageCollectionCheck
    End Get
  End Property
  Public Function SetLastGarbageCollectionCheck(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim result As Boolean

    Dim hasErrors As Boolean = False

    If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
      Try
        ' Uses the database clock rather than the local clock, so this time can be compared with
        ' other database times.
        m_LastGarbageCollectionCheck = g_DBAccess.GetDatabaseTime(connection, False)
        hasErrors = Not HandleChange(connection)

      Catch ex As Exception
        hasErrors = True
      Finally
        Storage_ReleaseRecordLock(connection)
      End Try
    Else
      hasErrors = True
    End If

    result = Not hasErrors
    Return result
  End Function
  Public ReadOnly Property LocalModelNumber() As Integer
    Get
      Return m_LocalModelNumber
    End Get
  End Property
  ''' <summary>
  ''' Reuses the number already stored for this task ID. If that is 0, it takes the next number from
  ''' the experiment, or from the project when there is no experiment ID, telling it whether this is
  ''' a partial model. It also sets a provisional display name. A result of 0 counts as failure.
  ''' </summary>
  Protected Function SetLocalModelNumber(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
    Dim result As Boolean

    Dim hasErrors As Boolean = False

    m_LocalModelNumber = Database_LocalModelNumberForTaskID(m_TaskID, connection)

    If m_LocalModelNumber = 0 Then
      If m_ExperimentID > 0 Then
        Dim experiment As clsDPExperiment
        experiment = Database_ExperimentForID(m_ExperimentID, connection)
        If experiment IsNot Nothing Then
          If m_LocalModelNumber = 0 Then
            m_LocalModelNumber = experiment.NextLocalModelNumber(m_ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs, connection)
          End If

          If m_LocalModelNumber > 0 Then
            If m_ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs Then
              m_DisplayName = experiment.Name & " Partial Model #" & m_LocalModelNumber
            Else
              m_DisplayName = experiment.Name & " Model #" & m_LocalModelNumber
            End If
          End If
        End If
      Else
        Dim project As clsDPProject
        project = Database_ProjectForID(m_ProjectID, connection)
        If project IsNot Nothing Then
          If m_LocalModelNumber = 0 Then
            m_LocalModelNumber = project.NextLocalModelNumber(m_ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs, connection)
          End If

          If m_LocalModelNumber > 0 Then
            If m_ModelScope = clsDPModel.ModelScopeEnum.PartialOutputs Then
              m_DisplayName = "Project Partial Model #" & m_LocalModelNumber
            Else
              m_DisplayName = "Project Model #" & m_LocalModelNumber
            End If
          End If
        End If

      End If
    End If

    If m_LocalModelNumber = 0 Then hasErrors = True

    result = Not hasErrors
    Return result
  End Function

  Public ReadOnly Property ModelScope() As clsDPModel.ModelScopeEnum
    Get
      Return m_ModelScope
    End Get
  End Property

  Public ReadOnly Property ModelType() As clsDPModel.ModelTypeEnum
    Get
      Return m_ModelType
    End Get
  End Property

  Public ReadOnly Property NumberOfClasses() As Integer
    Get
      Return m_NumberOfClasses
    End Get
  End Property

  ''' <summary>
  ''' Returns 0 when the inputs cannot be loaded.
  ''' </summary>
  Public ReadOnly Property NumberOfInputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get

      If Storage_LoadInputs(connection) Then
        Return m_Inputs.Count
      End If

      Return 0
    End Get
  End Property
  ''' <summary>
  ''' A stored count above 0 is returned directly. Otherwise the count is read from the processing
  ''' data and stored under the lock. Failures in that store are ignored: the value read is still
  ''' returned and simply not persisted. Because a stored 0 is read again, a count of 0 is looked up
  ''' on every call.
  ''' </summary>
  Public ReadOnly Property NumberOfOutputs(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      Dim result As Integer

      If m_NumberOfOutputs > 0 Then
        result = m_NumberOfOutputs

      ElseIf Storage_InitializeDataAccess(False, connection) Then
        result = m_Data.NumberOfOutputs

        If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
          Try
            m_NumberOfOutputs = result
            HandleChange(connection)

          Catch ex As Exception
          Finally
            Storage_ReleaseRecordLock(connection)
          End Try
        End If

      Else
        result = 0

      End If

      Return result
    End Get
  End Property
  ''' <summary>
  ''' Works the same way as NumberOfOutputs but takes the count from the task, stores it only when
  ''' it is positive, and passes False as the third argument of the lock request.
  ''' </summary>
  Public ReadOnly Property NumberOfWeights(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
    Get
      Dim result As Integer

      If m_NumberOfWeights > 0 Then
        result = m_NumberOfWeights

      ElseIf Storage_LoadTask(connection) Then
        result = m_Task.NumberOfWeights(connection)

        If result > 0 Then
          If Storage_RequestRecordLockAndRefresh(connection, True, False) Then
            Try
              m_NumberOfWeights = result
              HandleChange(connection)

            Catch ex As Exception
            Finally
              Storage_ReleaseRecordLock(connection)
            End Try
          End If
        End If

      Else
        result = 0

      End If

      Return result
    End Get
  End Property


  ''' <summary>
  ''' Field-name constants, each matching the m_ field with the same suffix.
  ''' </summary>
  Public Const s_DisplayName As String = "DisplayName"
  Public Const s_SubtaskNumber As String = "SubtaskNumber"
  Public Const s_TaskID As String = "TaskID"
  Public Const s_ExperimentID As String = "ExperimentID"
  Public Const s_ProjectID As String = "ProjectID"
  Public Const s_ModelScope As String = "ModelScope"
  Public Const s_ModelType As String = "ModelType"
  Public Const s_State As String = "State"
  Public Const s_PartialIndex As String = "PartialIndex"
  Public Const s_PromotionState As String = "PromotionState"
  Public Const s_PromotionTime As String = "PromotionTime"
  Public Const s_NumberOfClasses As String = "NumberOfClasses"
  Public Const s_NumberOfOutputs As String = "NumberOfOutputs"
  Public Const s_NumberOfWeights As String = "NumberOfWeights"
  Public Const s_TrainingEpochs As String = "TrainingEpochs"
  Public Const s_TrainingEpochOfBest As String = "TrainingEpochOfBest"
  Public Const s_TrainingSeconds As String = "TrainingSeconds"
  Public Const s_LastGarbageCollectionCheck As String = "LastGarbageCollectionCheck"
  Public Const s_ExperimentScore As String = "ExperimentScore"
  Public Const s_ExperimentScoreBasisString As String = "ExperimentScoreBasisString"
  Public Const s_ExperimentScoreProcessingSeconds As String = "ExperimentScoreProcessingSeconds"
  Public Const s_ProjectScore As String = "ProjectScore"
  Public Const s_ProjectScoreBasisString As String = "ProjectScoreBasisString"
  Public Const s_LocalModelNumber As String = "LocalModelNumber"
  Public Const s_IsBestExperimentScoreForPartialIndex As String = "IsBestExperimentScoreForPartialIndex"

End Class
