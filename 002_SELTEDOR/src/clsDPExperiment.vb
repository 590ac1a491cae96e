' Holds the stored state of one experiment in a project: its identity, lifecycle state, processing
' levels, evolution priorities, halt and adjust trigger levels, and bookkeeping for task
' generation and evolution. Shared arrays, read by position, map those levels to display text and
' to halt or adjust thresholds. The project-based constructor numbers and names the new
' experiment, stores it, and then creates its experiment columns, deleting the record again if
' that step fails. ActionDescription compares each trigger threshold with counts taken from the
' best model and from model history, and turns the result into a text report. ReleaseResources
' drops the cached project, processing list and data allocation, and releases only those flagged
' as loaded locally.
Partial Friend Class clsDPExperiment
    Inherits clsDPObject

#Region "Class Constants"

    ''' <summary>
    ''' The priority names and multipliers are parallel by position, so the fourth name, High, pairs
    ''' with 1.05; keep both arrays the same length and order.
    ''' </summary>
    Public Shared EvolutionPriorityEnumString() As String = {"Very Low", "Low", "Normal", "High", "Very High"}
    Public Shared EvolutionPriorityEnumMultiplier() As Double = {0.9, 0.95, 1.0, 1.05, 1.1}
    ''' <summary>
    ''' Positions matter here: the empty entries keep later names at their indexes, so inserting or
    ''' removing an entry shifts every name after it.
    ''' </summary>
    Public Shared ExperimentStateEnumString() As String = {"Unset", "Created", "Pending Routing", "Creating Routing", "Processing", "", "Pending Processor", "Halted", "Paused", "", "Deleted"}
    ''' <summary>
    ''' The first entry is empty, so the first named level sits at position 1; the next two arrays
    ''' follow the same layout.
    ''' </summary>
    Public Shared NeuralProcessingLevelEnumString() As String = {"", "Limited", "Partial", "Expanded"}
    Public Shared PreprocessingLevelEnumString() As String = {"", "None", "Limited", "Partial", "Expanded"}
    Public Shared TemporalProcessingLevelEnumString() As String = {"", "None", "Preprocessing Only", "Neural Only", "Preprocessing And Neural"}
    ''' <summary>
    ''' This array and the six below it each have four entries, one per trigger level name, and
    ''' ActionDescription indexes them directly with the stored trigger level, so those level values
    ''' must stay within 0 to 3.
    ''' </summary>
    Public Shared TriggerLevelEnumString() As String = {"Early", "Normal", "Delayed", "Never"}
    ''' <summary>
    ''' Fractions of 1, shown as percentages; at position 1 (Normal), halting needs 75% of the best
    ''' model's variations attempted.
    ''' </summary>
    Public Shared TriggerLevelHalt_PercentVariationsTried() As Double = {0.5, 0.75, 1.0, 1.0}
    Public Shared TriggerLevelHalt_PercentTopologiesTried() As Double = {0.25, 0.5, 1.0, 1.0}
    ''' <summary>
    ''' Per-processor figure that ActionDescription multiplies by the active processor count; Normal
    ''' with 4 active processors needs 10 * 4 = 40 models since the best.
    ''' </summary>
    Public Shared TriggerLevelHalt_ModelsTriedSinceBestPerProcessor() As Double = {5.0, 10.0, 25.0, 100.0}
    ''' <summary>
    ''' Whole count of top inputs passed to BestModelTopInputsTried; Early asks for 10 and Never for
    ''' 100.
    ''' </summary>
    Public Shared TriggerLevelHalt_TopInputsTriedForBest() As Integer = {10, 20, 30, 100}
    Public Shared TriggerLevelHalt_PercentInputRemovalsTriedForBest() As Double = {0.5, 0.75, 1.0, 1.0}
    ''' <summary>
    ''' Also multiplied by the active processor count; Delayed with 2 active processors needs 20 * 2
    ''' = 40 models during a plateau.
    ''' </summary>
    Public Shared TriggerLevelAdjust_ModelsTriedSincePlateauPerProcessor() As Integer = {5, 8, 20, 100}

    Public Const Object_ClassNameConst As String = "clsDPExperiment"
    Public Const Object_ClassFriendlyNameConst As String = "Experiment"
    ''' <summary>
    ''' Used with s_Name, s_ProjectID and s_State when the constructor generates a unique name.
    ''' </summary>
    Public Const Storage_TableNameConst As String = "Experiments"
    Public Const EXPANSION_DELINQUENT_MINUTES As Integer = 5
    Public Const ROUTING_DELINQUENT_MINUTES As Integer = 5
    Public Const STATE_REFRESH_TIME_IN_SECONDS As Integer = 5
    Public Const EVOLUTION_CHECK_BESTMODEL_IN_SECONDS As Integer = 5
    Public Const EVOLUTION_INPUTGROUPSIZE As Integer = 20
    Public Const GENERATION_INPUTGROUPSIZE As Integer = 20
    Public Const THRESHOLD_NEURALPOTENTIALRATIO_UPDATE As Double = 1.0
    Public Const PERCENTAGE_NEURALPOTENTIALRATIO As Double = 0.25
    Public Const NEURALPOTENTIALRATIO_TIMEOUT_INSECONDS As Integer = 15
    Public Const NEURALPOTENTIALRATIO_MINIMUM_INPUTS As Integer = 20
    Public Const MINIMUM_MODELSTOKEEP As Integer = 5
    Public Const MINIMUM_PROCESSINGTOKEEP As Integer = 100
    Public Const MINIMUM_PROCESSINGTOKEEP_EMERGENCY As Integer = 50
    Public Const PROPORTION_PARTIALMODELSTOKEEP As Double = 0.25
    Public Const INITIAL_THRESHOLD_NUMBEROFWEIGHTS As Integer = 1000000
    Public Const INITIAL_THRESHOLD_NUMBEROFVALUES As Integer = 10000000
    Public Const THRESHOLD_DATABASEPERCENTADJUSTMENT As Double = 0.25
    Public Const KEEP_DATABASEPERCENTADJUSTMENT As Double = 0.75
    ''' <summary>
    ''' Passed to ModelsDuringPlateau when ActionDescription counts plateau models.
    ''' </summary>
    Public Const ADJUST_THRESHOLDS_PER_ENTRY As Double = 0.1
    Public Const ADJUSTEXPERIMENT_THRESHOLD_BASISSAMPLES As Integer = 20
    Public Const ADJUSTEXPERIMENT_THRESHOLD_MINIMUM As Integer = 4
    ''' <summary>
    ''' Minimum passed to BestModelVariationCount for the overall variations line, while the
    ''' topology line uses MINIMUM_VARIATIONSOFBEST_TOPOLOGY.
    ''' </summary>
    Public Const MINIMUM_VARIATIONSOFBEST_OVERALL As Integer = 5
    Public Const MINIMUM_VARIATIONSOFBEST_TOPOLOGY As Integer = 2
    Public Const UNDERUSEDINPUTS_INPUTSTOCONSIDER As Integer = 200
    Public Const DEFAULT_TOP_INPUTS_TO_TEST As Integer = 20
    Public Const FAILCOUNT_HALTPROCESSING As Integer = 4

    Protected m_Name As String
    Protected m_ProjectID As Integer
    Protected m_ProcessingListID As Integer
    Protected m_State As ExperimentStateEnum
    Protected m_DataAllocationID As Integer
    Protected m_FirstProcessingTime As DateTime
    Protected m_LastPauseStartTime As DateTime
    Protected m_LastWorkUnitClaimedTime As DateTime
    ''' <summary>
    ''' Running total of earlier pause time in seconds, kept apart from the start of the current
    ''' pause in m_LastPauseStartTime.
    ''' </summary>
    Protected m_TotalPreviousPauseSeconds As Double
    Protected m_NotificationEmail As String
    Protected m_Notes As String
    Protected m_LocalExperimentNumber As Integer
    Protected m_LastLocalModelNumber As Integer
    Protected m_LastLocalPartialModelNumber As Integer
    Protected m_HaltedReason As String
    Protected m_NeuralPotentialRatio As Double
    Protected m_NeuralPotentialRatioUpdateTime As DateTime
    Protected m_FailCount As Integer
    Protected m_PendingTaskPriorityUpdate As PendingTaskPriorityUpdateEnum
    Protected m_NeuralProcessingLevel As NeuralProcessingLevelEnum
    Protected m_PreprocessingLevel As PreprocessingLevelEnum
    Protected m_TemporalProcessingLevel As TemporalProcessingLevelEnum
    Protected m_EvolveNNTopologyPriority As EvolutionPriorityEnum
    Protected m_EvolveNNParameterPriority As EvolutionPriorityEnum
    Protected m_HaltExperimentTriggerLevel As TriggerLevelEnum
    Protected m_AdjustExperimentTriggerLevel As TriggerLevelEnum
    Protected m_AdjustExperimentState As AdjustExperimentStateEnum
    ''' <summary>
    ''' Read only through AdjustExperimentContributionCountThreshold, which hides it while the
    ''' adjust state is Off.
    ''' </summary>
    Protected m_AdjustExperimentContributionCountThreshold As Integer
    Protected m_LastTaskGeneration_Time As DateTime
    Protected m_LastTaskGeneration_SecondsAllocated As Integer
    Protected m_LastTaskGeneration_MaximumInputs As Integer
    Protected m_LastTaskGeneration_Flags As TaskGenerationFlagsEnum
    Protected m_LastTaskEvolution_Time As DateTime
    Protected m_LastTaskEvolution_SecondsAllocated As Integer
    Protected m_LastTaskEvolution_MaximumInputs As Integer
    Protected m_LastTaskEvolution_Flags As TaskGenerationFlagsEnum
    ''' <summary>
    ''' The three cached related objects are filled elsewhere; ReleaseResources clears them and
    ''' releases each one only if its LoadedLocally flag is set.
    ''' </summary>
    Protected m_DataAllocation As clsDPDataAllocation
    Protected m_ProcessingList As clsDPProcessingList
    Protected m_Project As clsDPProject
    Protected m_LastStateCheckUTCTime As DateTime
    Protected m_ConditionInformation As clsDPProcessingListItemParameter.ConditionInformationClass
    Protected m_ConditionInformationSetToRawInputs As Boolean
    Protected m_BestModelIDDuringEvolution As Integer
    Protected m_BestModelIDLastCheck As DateTime
    Protected m_NumberOfRawInputs As Integer
    ''' <summary>
    ''' Ownership flags for the cached objects above; a reference whose flag is False is dropped but
    ''' not released.
    ''' </summary>
    Protected m_DataAllocationLoadedLocally As Boolean
    Protected m_ProcessingListLoadedLocally As Boolean
    Protected m_ProjectLoadedLocally As Boolean

    ''' <summary>
    ''' Stored column names. They don't always follow the field names (s_LastTaskGeneration_Time
    ''' maps to LastTaskGenerationTime), so use these constants rather than building names from
    ''' fields.
    ''' </summary>
    Public Const s_Name As String = "Name"
    Public Const s_ProjectID As String = "ProjectID"
    Public Const s_ProcessingListID As String = "ProcessingListID"
    Public Const s_State As String = "State"
    Public Const s_DataAllocationID As String = "DataAllocationID"
    Public Const s_FirstProcessingTime As String = "FirstProcessingTime"
    Public Const s_LastPauseStartTime As String = "LastPauseStartTime"
    Public Const s_LastWorkUnitClaimedTime As String = "LastWorkUnitClaimedTime"
    Public Const s_TotalPreviousPauseSeconds As String = "TotalPreviousPauseSeconds"
    Public Const s_NotificationEmail As String = "NotificationEmail"
    Public Const s_Notes As String = "Notes"
    Public Const s_LocalExperimentNumber As String = "LocalExperimentNumber"
    Public Const s_LastLocalModelNumber As String = "LastLocalModelNumber"
    Public Const s_LastLocalPartialModelNumber As String = "LastLocalPartialModelNumber"
    Public Const s_HaltedReason As String = "HaltedReason"
    Public Const s_NeuralPotentialRatio As String = "NeuralPotentialRatio"
    Public Const s_NeuralPotentialRatioUpdateTime As String = "NeuralPotentialRatioUpdateTime"
    Public Const s_FailCount As String = "FailCount"
    Public Const s_PendingTaskPriorityUpdate As String = "PendingTaskPriorityUpdate"
    Public Const s_NeuralProcessingLevel As String = "NeuralProcessingLevel"
    Public Const s_PreprocessingLevel As String = "PreprocessingLevel"
    Public Const s_TemporalProcessingLevel As String = "TemporalProcessingLevel"
    Public Const s_EvolveNNTopologyPriority As String = "EvolveNNTopologyPriority"
    Public Const s_EvolveNNParameterPriority As String = "EvolveNNParameterPriority"
    Public Const s_HaltExperimentTriggerLevel As String = "HaltExperimentTriggerLevel"
    Public Const s_AdjustExperimentTriggerLevel As String = "AdjustExperimentTriggerLevel"
    Public Const s_AdjustExperimentState As String = "AdjustExperimentState"
    Public Const s_AdjustExperimentContributionCountThreshold As String = "AdjustExperimentContributionCountThreshold"
    Public Const s_LastTaskGeneration_Time As String = "LastTaskGenerationTime"
    Public Const s_LastTaskGeneration_SecondsAllocated As String = "LastTaskGeneration_SecondsAllocated"
    Public Const s_LastTaskGeneration_MaximumInputs As String = "LastTaskGeneration_MaximumInputs"
    Public Const s_LastTaskGeneration_Flags As String = "LastTaskGeneration_Flags"
    Public Const s_LastTaskEvolution_Time As String = "LastTaskEvolutionTime"
    Public Const s_LastTaskEvolution_SecondsAllocated As String = "LastTaskEvolution_SecondsAllocated"
    Public Const s_LastTaskEvolution_MaximumInputs As String = "LastTaskEvolution_MaximumInputs"
    Public Const s_LastTaskEvolution_Flags As String = "LastTaskEvolution_Flags"

    ''' <summary>
    ''' Makes an instance with no storage access; every constructor here passes False to the base
    ''' constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' Fills the fields from an existing stored row through Storage_Reload.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        Storage_Reload(dataWrapper)
    End Sub

    ''' <summary>
    ''' Creates and stores a new experiment for a project. On any failure it leaves the object
    ''' invalid instead of raising, so callers must check validity.
    ''' </summary>
    Public Sub New(ByVal projectID As Integer, Optional ByVal processingListID As Integer = 0, Optional ByVal dataAllocationID As Integer = 0, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)

        ' This must be a unique name because we'll be using
        ' it to retrieve additional columns if needed.
        '
        MyBase.New(False)

        Try
            m_ProjectID = projectID

            ' The project is fetched only to get the next local experiment number; if it is not
            ' found, the number stays 0 and a generated name is used instead.
            Dim project As clsDPProject = Database_ProjectForID(projectID, connection)
            If project IsNot Nothing Then
                m_LocalExperimentNumber = project.NextLocalExperimentNumber(connection)
            End If

            ' A local number of 3 gives the name "Experiment #3"; otherwise the generator receives
            ' the project ID and the Deleted state next to their column names.
            If m_LocalExperimentNumber > 0 Then
                m_Name = "Experiment #" & m_LocalExperimentNumber

            Else
                m_Name = Database_GenerateUniqueName( _
                               Object_ClassFriendlyNameConst, _
                               Storage_TableNameConst, _
                               s_Name, _
                               s_ProjectID, projectID, _
                               s_State, CInt(ExperimentStateEnum.Deleted))
            End If

            m_ProcessingListID = processingListID

            m_DataAllocationID = dataAllocationID

            ' Takes the default notification address from the local computer record when one
            ' exists, and otherwise leaves it at its initial value.
            If MyComputerRecord() IsNot Nothing Then
                m_NotificationEmail = MyComputerRecord.Notification_DefaultEmail
            End If

            m_State = ExperimentStateEnum.Created


            '** The following two must be last
            Storage_Add(connection)

            ' ID > 0 shows that Storage_Add stored the row, and column creation runs only after
            ' that. If column creation fails, the row is deleted and the ID and validity reset, so
            ' the caller never holds a half-made experiment.
            If (ID > 0) AndAlso (Not CreateExperimentColumnsFromProjectColumns(connection)) Then
                Storage_Delete(, connection)
                m_ID = 0
                m_IsValid = False
            End If

        Catch ex As Exception
            ' Any exception from lookup, naming or storage ends here, so a partly stored
            ' experiment can be left behind if the failure comes after Storage_Add.
            m_IsValid = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns the result of Clear_Object and resets every field. Time fields go to
    ''' DateTime.FromOADate(0), the same moment as the date literals used here, which other code
    ''' compares against as a never-set value.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        ' Purpose : Clear all member variables to their default state

        Clear = Clear_Object()

        m_ProjectID = 0
        m_ProcessingListID = 0
        m_DataAllocationID = 0
        m_Name = ""
        m_State = ExperimentStateEnum.Unset
        m_Project = Nothing
        m_ProcessingList = Nothing
        m_DataAllocation = Nothing
        m_LastTaskGeneration_Time = DateTime.FromOADate(0)
        m_LastTaskEvolution_Time = DateTime.FromOADate(0)
        m_LastTaskGeneration_SecondsAllocated = 0
        m_LastTaskGeneration_MaximumInputs = 0
        m_LastTaskGeneration_Flags = TaskGenerationFlagsEnum.None
        m_LastTaskEvolution_SecondsAllocated = 0
        m_LastTaskEvolution_MaximumInputs = 0
        m_LastTaskEvolution_Flags = TaskGenerationFlagsEnum.None
        m_FirstProcessingTime = DateTime.FromOADate(0)
        m_LastPauseStartTime = DateTime.FromOADate(0)
        m_LastWorkUnitClaimedTime = DateTime.FromOADate(0)
        m_LastStateCheckUTCTime = #12/30/1899#
        m_TotalPreviousPauseSeconds = 0
        m_NotificationEmail = ""
        m_Notes = ""
        m_HaltedReason = ""
        m_NeuralPotentialRatio = 0
        m_NeuralPotentialRatioUpdateTime = #12/30/1899#
        m_NeuralProcessingLevel = NeuralProcessingLevelEnum.Unset
        m_PreprocessingLevel = PreprocessingLevelEnum.Unset
        m_TemporalProcessingLevel = TemporalProcessingLevelEnum.Unset
        ' Priorities and trigger levels default to Normal, not Unset, so the threshold arrays
        ' always get a valid index after a clear.
        m_EvolveNNTopologyPriority = EvolutionPriorityEnum.Normal
        m_EvolveNNParameterPriority = EvolutionPriorityEnum.Normal
        m_HaltExperimentTriggerLevel = TriggerLevelEnum.Normal
        m_AdjustExperimentTriggerLevel = TriggerLevelEnum.Normal
        m_AdjustExperimentState = AdjustExperimentStateEnum.Off
        m_AdjustExperimentContributionCountThreshold = 0
        m_LocalExperimentNumber = 0
        m_LastLocalModelNumber = 0
        m_LastLocalPartialModelNumber = 0
        m_ConditionInformation = Nothing
        m_ConditionInformationSetToRawInputs = False
        m_BestModelIDDuringEvolution = 0
        m_BestModelIDLastCheck = #12/30/1899#
        m_NumberOfRawInputs = 0
        m_FailCount = 0
        m_PendingTaskPriorityUpdate = PendingTaskPriorityUpdateEnum.None
        m_DataAllocationLoadedLocally = False
        m_ProcessingListLoadedLocally = False
        m_ProjectLoadedLocally = False

    End Function

    ''' <summary>
    ''' Starts from the base result and ANDs in each child release. A child returning False does not
    ''' stop the others, but an exception skips any later children and returns False.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean

        ReleaseResources = MyBase.ReleaseResources

        Try
            If m_Project IsNot Nothing Then
                ' The field is cleared before the release call, so the reference is gone even if
                ' the release fails or throws.
                Dim project As clsDPProject = m_Project
                m_Project = Nothing
                If m_ProjectLoadedLocally Then
                    If Not project.ReleaseResources Then ReleaseResources = False
                    m_ProjectLoadedLocally = False
                End If
            End If

            If m_ProcessingList IsNot Nothing Then
                Dim processingList As clsDPProcessingList = m_ProcessingList
                m_ProcessingList = Nothing
                If m_ProcessingListLoadedLocally Then
                    If Not processingList.ReleaseResources Then ReleaseResources = False
                    m_ProcessingListLoadedLocally = False
                End If
            End If

            If m_DataAllocation IsNot Nothing Then
                Dim dataAllocation As clsDPDataAllocation = m_DataAllocation
                m_DataAllocation = Nothing
                If m_DataAllocationLoadedLocally Then
                    If Not dataAllocation.ReleaseResources Then ReleaseResources = False
                    m_DataAllocationLoadedLocally = False
                End If
            End If

        Catch ex As Exception
            ReleaseResources = False
        End Try

    End Function

#End Region

#Region "Class Properties"

    Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.Experiment
        End Get
    End Property
    Public Overrides ReadOnly Property Object_ClassName As String
        Get
            Return Object_ClassNameConst
        End Get
    End Property
    Public Overrides ReadOnly Property Object_ClassFriendlyName As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property
    ''' <summary>
    ''' Only includeTypeForEmail changes the text, by adding an "Experiment: " prefix; the other two
    ''' options are ignored.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            ' Purpose : Return the text to use as the source in writing messages
            Object_MessageSourceText = ReportString
            If includeTypeForEmail Then Object_MessageSourceText = "Experiment: " & Object_MessageSourceText
        End Get
    End Property


    ''' <summary>
    ''' Uses the loaded project's report text if there is one, otherwise the project ID. With
    ''' project 7 not loaded, an empty name and ID 42, the result is "Project #7, Experiment #42".
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get
            If m_Project IsNot Nothing Then
                ReportString = m_Project.ReportString & ", "
            ElseIf m_ProjectID > 0 Then
                ReportString = "Project #" & m_ProjectID & ", "
            Else
                ReportString = ""
            End If

            If m_Name <> "" Then
                ReportString &= m_Name
            Else
                ReportString &= "Experiment #" & m_ID
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a multi-line report of the halt conditions, then the adjust condition, each followed
    ''' by "(complete)" or its current value. With forHaltPanel set, the headings and the adjust
    ''' section are left out, so only the halt condition lines remain.
    ''' </summary>
    Public ReadOnly Property ActionDescription(Optional ByVal forHaltPanel As Boolean = False, Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim text As String = ""

            ' Determine the number of processors active.
            '
            Dim numberOfProcessorsActive As Integer = Database_GetOverallActiveProcessorCount(connection)
            ' Keeps the per-processor thresholds from dropping to zero when no processors are
            ' active, so Normal then still needs 10 models since the best.
            If numberOfProcessorsActive = 0 Then numberOfProcessorsActive = 1

            If m_HaltExperimentTriggerLevel = TriggerLevelEnum.Never Then
                ' For the halt panel the Never case returns an empty halt section.
                If Not forHaltPanel Then text = "Do not halt experiment."

            Else
                If Not forHaltPanel Then text = "Halt experiment when all of the following are true:" & vbCrLf
                text &= "   " & Chr(149) & "   " & (TriggerLevelHalt_PercentVariationsTried(m_HaltExperimentTriggerLevel) * 100) & "% variations of the best model attempted"

                ' Determine the best model variations complete by type
                '
                Dim worstComplete As Integer = 0
                Dim validVariations As Integer = 0
                Dim percentComplete As Double = 0
                ' The status suffix appears only when BestModelVariationCount returns True; its
                ' ByRef outputs are reused by the topology call below.
                If BestModelVariationCount(worstComplete, validVariations, percentComplete, , connection, MINIMUM_VARIATIONSOFBEST_OVERALL) Then
                    If percentComplete < TriggerLevelHalt_PercentVariationsTried(m_HaltExperimentTriggerLevel) Then
                        text &= " (currently " & (percentComplete * 100).ToString("F1") & "%)"
                    Else
                        text &= " (complete)"
                    End If
                End If

                text &= vbCrLf & "   " & Chr(149) & "   " & (TriggerLevelHalt_PercentTopologiesTried(m_HaltExperimentTriggerLevel) * 100) & "% topologies of the best model attempted"
                ' Same measure, limited to topology evolution and using the smaller topology
                ' minimum.
                If BestModelVariationCount(worstComplete, validVariations, percentComplete, clsDPTask.EvolutionTypeEnum.Topology, connection, MINIMUM_VARIATIONSOFBEST_TOPOLOGY) Then
                    If percentComplete < TriggerLevelHalt_PercentTopologiesTried(m_HaltExperimentTriggerLevel) Then
                        text &= " (currently " & (percentComplete * 100).ToString("F1") & "%)"
                    Else
                        text &= " (complete)"
                    End If
                End If

                ' Early with 3 active processors shows 5 * 3 = 15 models tried since best.
                text &= vbCrLf & "   " & Chr(149) & "   " & (TriggerLevelHalt_ModelsTriedSinceBestPerProcessor(m_HaltExperimentTriggerLevel) * numberOfProcessorsActive) & " models tried since best"
                Dim modelsSinceBestCount As Integer = ModelsSinceBest(connection)
                If modelsSinceBestCount < TriggerLevelHalt_ModelsTriedSinceBestPerProcessor(m_HaltExperimentTriggerLevel) * numberOfProcessorsActive Then
                    text &= " (currently " & ModelsSinceBest(connection) & ")"
                Else
                    text &= " (complete)"
                End If

                Dim topInputsTried As Integer = 0
                text &= vbCrLf & "   " & Chr(149) & "   Top " & TriggerLevelHalt_TopInputsTriedForBest(m_HaltExperimentTriggerLevel) & " inputs tried with best model"
                ' BestModelTopInputsTried returns True once the required number of top inputs has
                ' been tried, and reports the count reached through topInputsTried.
                If Not BestModelTopInputsTried(TriggerLevelHalt_TopInputsTriedForBest(m_HaltExperimentTriggerLevel), connection, True, topInputsTried) Then
                    text &= " (currently " & topInputsTried & ")"
                Else
                    text &= " (complete)"
                End If

                ' InputRemovalsTried
                '
                Dim numberOfInputs As Integer = 0
                ' topInputsTried is reused here to hold the number of input removals already
                ' completed for the best model.
                topInputsTried = BestModelInputRemovalsTried(connection, numberOfInputs)
                ' Models with 0 or 1 input get no removal line, which matches
                ' BestModelInputRemovalsTried counting nothing for them.
                If numberOfInputs > 1 Then
                    text &= vbCrLf & "   " & Chr(149) & "   " & (TriggerLevelHalt_PercentInputRemovalsTriedForBest(m_HaltExperimentTriggerLevel) * 100) & "% inputs removed from best model"
                    ' 3 removals of 8 inputs gives 0.375. That is below Normal's 0.75, so the line
                    ' ends "(currently 37.5%)".
                    percentComplete = CDbl(topInputsTried) / CDbl(numberOfInputs)
                    If percentComplete < TriggerLevelHalt_PercentInputRemovalsTriedForBest(m_HaltExperimentTriggerLevel) Then
                        text &= " (currently " & (percentComplete * 100).ToString("F1") & "%)"
                    Else
                        text &= " (complete)"
                    End If
                End If
            End If

            If Not forHaltPanel Then
                If m_AdjustExperimentTriggerLevel = TriggerLevelEnum.Never Then
                    text &= vbCrLf & vbCrLf & "Do not adjust experiment."
                Else
                    text &= vbCrLf & vbCrLf & "Adjust experiment when the following is true:"
                    text &= vbCrLf & "   " & Chr(149) & "   " & (TriggerLevelAdjust_ModelsTriedSincePlateauPerProcessor(m_AdjustExperimentTriggerLevel) * numberOfProcessorsActive) & " models tried during plateau"
                    ' Plateau count compared with the per-processor adjust threshold times the
                    ' active processors.
                    Dim plateauModelCount As Integer = ModelsDuringPlateau(ADJUST_THRESHOLDS_PER_ENTRY, connection)
                    If plateauModelCount < TriggerLevelAdjust_ModelsTriedSincePlateauPerProcessor(m_AdjustExperimentTriggerLevel) * numberOfProcessorsActive Then
                        text &= " (currently " & plateauModelCount & ")"
                    Else
                        text &= " (complete)"
                    End If
                End If
            End If
            ActionDescription = text

        End Get
    End Property


    ''' <summary>
    ''' Returns 0 whenever the adjust state is Off, whatever value is stored, and widens the stored
    ''' Integer to Double.
    ''' </summary>
    Public ReadOnly Property AdjustExperimentContributionCountThreshold() As Double
        ' Purpose : Returns the value at which inputs have been tried enough times.
        Get
            If AdjustExperimentState <> AdjustExperimentStateEnum.Off Then
                Return m_AdjustExperimentContributionCountThreshold
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property AdjustExperimentState() As AdjustExperimentStateEnum
        Get
            Return m_AdjustExperimentState
        End Get
    End Property
    Public ReadOnly Property AdjustExperimentTriggerLevel() As TriggerLevelEnum
        Get
            Return m_AdjustExperimentTriggerLevel
        End Get
    End Property

    ''' <summary>
    ''' Takes the record lock and refreshes first, so the comparison uses the stored value.
    ''' HandleChange runs only on a real change, and the lock is released in Finally. Returns True
    ''' when nothing changed; returns False if the lock is refused, an exception occurs or
    ''' HandleChange fails.
    ''' </summary>
    Public Function SetAdjustExperimentTriggerLevel(ByVal value As TriggerLevelEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean


        SetAdjustExperimentTriggerLevel = True

        If Storage_RequestRecordLockAndRefresh(connection, True) Then
            Try

                If value <> m_AdjustExperimentTriggerLevel Then
                    m_AdjustExperimentTriggerLevel = value
                    SetAdjustExperimentTriggerLevel = HandleChange(connection)
                End If

            Catch ex As Exception
                SetAdjustExperimentTriggerLevel = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            SetAdjustExperimentTriggerLevel = False
        End If

    End Function

    ''' <summary>
    ''' For each input of the best model, builds a seed task from the best task with that input
    ''' removed. It finds the stored task with the same variation key and counts it if that task's
    ''' state is Completed or later. Sets numberOfInputs to the best model's input count, or 0 when
    ''' there is no best model.
    ''' </summary>
    Public Function BestModelInputRemovalsTried(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef numberOfInputs As Integer = 0) As Integer
        Dim inputsTried As Integer = 0
        numberOfInputs = 0

        Dim bestModel As clsDPModel = Me.BestModel(connection)
        If bestModel IsNot Nothing Then
            numberOfInputs = bestModel.NumberOfInputs(connection)
            If numberOfInputs > 1 Then
                Dim bestTask As clsDPTask = bestModel.Task(connection)
                If bestTask IsNot Nothing Then
                    ' Both ratios are read once from the best task and reused for every input's
                    ' candidate task.
                    Dim smoothingEquivalence As Double = bestTask.TypicalSmoothingEquivalence(connection)
                    Dim samplesToWeightsRatio As Double = bestTask.SamplesToWeightsRatio(connection)

                    For Each input As clsDPModelInput In bestModel.Inputs(connection)

                        Dim inputTask As New clsDPTask(bestTask, clsDPObject.CopyReasonEnum.CreateSeedFromSibling, clsDPTask.EvolutionTypeEnum.InputReduction, "Remove " & input.DisplayName(), True, connection)
                        If inputTask.RemoveInput(input.ExperimentColumnID, connection) Then
                            If inputTask.SetParametersToDefault_AdjustForNewInputs(samplesToWeightsRatio, smoothingEquivalence, connection) Then
                                ' Candidates outside the experiment's preprocessing, neural and
                                ' temporal filters are neither counted nor stored.
                                If inputTask.IsValidUnderExperimentFilters(Me.PreprocessingLevel, Me.NeuralProcessingLevel, Me.TemporalProcessingLevel, connection) Then
                                    Dim taskVariationKey As String = inputTask.TaskVariationKey(True, connection)
                                    ' An empty variation key means no lookup, so that input is
                                    ' skipped.
                                    If taskVariationKey <> "" Then
                                        Dim task As clsDPTask = Database_TaskForTaskVariationKey(taskVariationKey, m_ID, m_ProjectID, connection)
                                        If task IsNot Nothing Then
                                            ' Relies on task states being ordered, so any state at
                                            ' or beyond Completed counts as tried.
                                            If task.TaskState >= clsDPTask.TaskStateEnum.Completed Then
                                                inputsTried += 1
                                            End If
                                        Else
                                            ' Adds a missing candidate as a new task only off the
                                            ' main thread, and only if the best task has finished
                                            ' at least one evolution. Calls from the main thread,
                                            ' such as report building, therefore only count.
                                            If Not IsMainThread() Then
                                                If bestTask.LastCompleteEvolutionTime <> #12/30/1899# Then
                                                    inputTask.Storage_AddIfUniqueVariation(, connection, , , bestTask.ID)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next input
                End If

            End If
        End If

        BestModelInputRemovalsTried = inputsTried
    End Function

    ''' <summary>
    ''' Formats the result as tried/total, such as "3/8", or "0/0" when there is no best model.
    ''' </summary>
    Public Function BestModelInputRemovalsTriedReport(Optional ByVal connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Dim numberOfInputs As Integer = 0
        Dim inputsTried As Integer = BestModelInputRemovalsTried(connection, numberOfInputs)
        BestModelInputRemovalsTriedReport = inputsTried & "/" & numberOfInputs
    End Function

#End Region

End Class
