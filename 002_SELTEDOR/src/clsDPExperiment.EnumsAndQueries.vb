' Defines the integer codes stored in an experiment's table row, and the code that maps those
' codes to table columns, to drop-down columns and to SQL selection text.
' Storage_VerifyTable_ClassSpecific makes sure each column exists with a default value.
' Storage_Write_ClassSpecific copies the matching m_ fields into a data-set row under the same
' column-name constants, so a new field has to be added to both lists to be kept. The ComboColumn
' functions turn a contiguous range of one enum into value/label pairs through the matching
' EnumString functions. The QueryString functions build SELECT text whose state filters are
' numeric comparisons, so the order and numbers of the ExperimentStateEnum members decide which
' rows each query returns.
Partial Class clsDPExperiment
    Inherits clsDPObject

    ''' <summary>
    ''' Off is 0, which is also the column default. QueryStringForHaveAdjustedExperiments selects
    ''' every row whose value is not Off, so Triggered and ManuallyActivated rows both count as
    ''' adjusted.
    ''' </summary>
    Public Enum AdjustExperimentStateEnum
        Off
        Triggered
        ManuallyActivated
    End Enum
    ''' <summary>
    ''' Stored as the integers 0 to 4 in the two EvolveNN priority columns, whose default of 2 is
    ''' Normal. NumberOfLevels (5) is a count, not a level, and the combo stops at VeryHigh.
    ''' </summary>
    Public Enum EvolutionPriorityEnum
        VeryLow
        Low
        Normal
        High
        VeryHigh
        NumberOfLevels
    End Enum
    ''' <summary>
    ''' These numbers are written to the State column and compared by range in the queries below.
    ''' For example, the active range is 4 to 6 and the display range is 1 to 9, so inserting or
    ''' reordering a member would change what stored rows mean and which rows each query returns.
    ''' </summary>
    Public Enum ExperimentStateEnum
        Unset
        Created
        PendingRouting
        CreatingRouting
        Processing
        ''' <summary>
        ''' _Unused0_ (5) and _Unused2_ (9) hold their positions so that PendingProcessor stays 6,
        ''' Halted 7, Paused 8 and Deleted 10.
        ''' </summary>
        _Unused0_
        PendingProcessor
        Halted
        Paused
        _Unused2_
        Deleted
        ''' <summary>
        ''' NumberOfStates is 11, one past Deleted. ComboColumnForExperimentState loops to this
        ''' value minus one.
        ''' </summary>
        NumberOfStates
        ''' <summary>
        ''' Names the queries compare with. SwitchingDataSet takes the retired position 5 inside
        ''' the active range (QueryStringForActiveExperiments). ProcessingCompleted is Halted, the
        ''' state of an experiment whose processing has ended. No state marks an experiment as
        ''' failed, running under another name, scoring its desired output or broken, so
        ''' FailedToProcess, Running and NeuralScoringDesiredOutput take the retired position 9,
        ''' which no row holds ("=" never matches, "&lt;&gt;" always does), and
        ''' IncorrectPartialState is that position too, so "&lt;" keeps every state but Deleted.
        ''' </summary>
        SwitchingDataSet = _Unused0_
        ''' <summary>
        ''' Each alias shares the number of an earlier member, so turning a stored value back into a
        ''' name through Enum methods can give either name of the pair.
        ''' </summary>
        ProcessingCompleted = Halted
        FailedToProcess = _Unused2_
        Running = _Unused2_
        NeuralScoringDesiredOutput = _Unused2_
        IncorrectPartialState = _Unused2_
    End Enum
    ''' <summary>
    ''' Unset (0) is the column default and is left out of the combo, which offers 1 to 3.
    ''' </summary>
    Public Enum NeuralProcessingLevelEnum
        Unset
        LimitedSettings
        PartialSettings
        ExpandedSettings
        NumberOfLevels
    End Enum
    ''' <summary>
    ''' Stored in the PendingTaskPriorityUpdate column with the default None (0). NumberOfValues is
    ''' a count, not a value to store.
    ''' </summary>
    Public Enum PendingTaskPriorityUpdateEnum
        None
        AllTasks
        NeuralOnly
        NumberOfValues
    End Enum
    ''' <summary>
    ''' Unset (0) is the column default. NoPreprocessing (1) is an explicit choice and is the first
    ''' value the combo offers, running through ExpandedPreprocessing (4).
    ''' </summary>
    Public Enum PreprocessingLevelEnum
        Unset
        NoPreprocessing
        LimitedPreprocessing
        PartialPreprocessing
        ExpandedPreprocessing
        NumberOfLevels
    End Enum
    ''' <summary>
    ''' Bit flags: each base member is a distinct power of two, and 8 is not used. Several flags
    ''' therefore combine with Or into one integer for the two Flags columns and are tested with
    ''' And. For example, NoNewTasks Or LessThanMaxTasks is 2 + 32 = 34.
    ''' </summary>
    Public Enum TaskGenerationFlagsEnum
        None = 0
        TimedOut = 1
        NoNewTasks = 2
        NoStatesAdvanced = 4
        LessThanMaxInputs = 16
        LessThanMaxTasks = 32
        ''' <summary>
        ''' The names task generation and evolution set these flags under.
        ''' </summary>
        NoTasksAdded = NoNewTasks
        ''' <summary>
        ''' Each alias equals its base member, so Or-ing an alias with its base sets no extra bit,
        ''' and testing for either name tests the same bit.
        ''' </summary>
        NoInputStatesAdvanced = NoStatesAdvanced
        LessThanMaxTasksEvolved = LessThanMaxTasks
    End Enum
    ''' <summary>
    ''' Unset (0) is the column default and means no level was stored. None (1) is an explicit
    ''' setting of no temporal processing. The combo offers None through AllTemporal (1 to 4).
    ''' </summary>
    Public Enum TemporalProcessingLevelEnum
        Unset
        None
        PreprocessingOnly
        NeuralOnly
        AllTemporal
        NumberOfLevels
    End Enum
    ''' <summary>
    ''' This enum has no Unset member: Early is 0. A stored 0 therefore means Early, and the trigger
    ''' columns default to 1, which is Normal. The combos offer Early through Never (0 to 3) and
    ''' leave out NumberOfLevels.
    ''' </summary>
    Public Enum TriggerLevelEnum
        Early
        Normal
        Delayed
        Never
        NumberOfLevels
    End Enum

    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        ' Every call gets the same ByRef success, connection, errorMessage and tableChanged
        ' arguments, so each call can see and update what the earlier ones left in them. The
        ' string width of 255 matches the limit Storage_Write_ClassSpecific passes to
        ' SetStringValue for the same column.
        Call Storage_VerifyColumn_String(success, connection, clsDPExperiment.s_Name, 255, errorMessage, tableChanged, "", False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_ProjectID, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_ProcessingListID, errorMessage, tableChanged, 0, False)
        ' State defaults to 0 (Unset). QueryStringForDisplay and the visible filter of
        ' QueryStringForProjectID both leave out rows in that state.
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_State, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_DataAllocationID, errorMessage, tableChanged, 0, False)
        ' Every date column gets the same #12/30/1899# default. In the ascending ORDER BY queries
        ' on time columns, a row still holding that value sorts before any later time.
        Call Storage_VerifyColumn_Date(success, connection, clsDPExperiment.s_LastTaskGeneration_Time, errorMessage, tableChanged, #12/30/1899#)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastTaskGeneration_SecondsAllocated, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastTaskGeneration_MaximumInputs, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastTaskGeneration_Flags, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Date(success, connection, clsDPExperiment.s_LastTaskEvolution_Time, errorMessage, tableChanged, #12/30/1899#)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastTaskEvolution_SecondsAllocated, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastTaskEvolution_MaximumInputs, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastTaskEvolution_Flags, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Date(success, connection, clsDPExperiment.s_FirstProcessingTime, errorMessage, tableChanged, #12/30/1899#)
        Call Storage_VerifyColumn_Date(success, connection, clsDPExperiment.s_LastPauseStartTime, errorMessage, tableChanged, #12/30/1899#)
        Call Storage_VerifyColumn_Date(success, connection, clsDPExperiment.s_LastWorkUnitClaimedTime, errorMessage, tableChanged, #12/30/1899#)
        Call Storage_VerifyColumn_Double(success, connection, clsDPExperiment.s_TotalPreviousPauseSeconds, errorMessage, tableChanged, 0.0)
        Call Storage_VerifyColumn_String(success, connection, clsDPExperiment.s_NotificationEmail, 255, errorMessage, tableChanged, "", False)
        ' Notes is a memo column with no width. It is written by a plain Value assignment, not by
        ' the length-limited SetStringValue.
        Call Storage_VerifyColumn_Memo(success, connection, clsDPExperiment.s_Notes, errorMessage, tableChanged, "")
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LocalExperimentNumber, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastLocalModelNumber, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_LastLocalPartialModelNumber, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_String(success, connection, clsDPExperiment.s_HaltedReason, 255, errorMessage, tableChanged, "", False)
        ' The three level columns default to 0, which is the Unset member of each level enum.
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_NeuralProcessingLevel, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_PreprocessingLevel, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_TemporalProcessingLevel, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Double(success, connection, clsDPExperiment.s_NeuralPotentialRatio, errorMessage, tableChanged, 0.0)
        Call Storage_VerifyColumn_Date(success, connection, clsDPExperiment.s_NeuralPotentialRatioUpdateTime, errorMessage, tableChanged, #12/30/1899#)
        ' The default 2 is the position of Normal in EvolutionPriorityEnum (VeryLow 0, Low 1,
        ' Normal 2). Reordering that enum would change what existing rows and this default mean.
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_EvolveNNTopologyPriority, errorMessage, tableChanged, 2, False)                    ' normal
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_EvolveNNParameterPriority, errorMessage, tableChanged, 2, False)              ' normal
        ' The default 1 is TriggerLevelEnum.Normal, because that enum starts at Early = 0.
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_HaltExperimentTriggerLevel, errorMessage, tableChanged, 1, False)             ' normal
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_AdjustExperimentTriggerLevel, errorMessage, tableChanged, 1, False)           ' normal
        ' 0 is AdjustExperimentStateEnum.Off, so new rows are not returned by
        ' QueryStringForHaveAdjustedExperiments until their state is changed.
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_AdjustExperimentState, errorMessage, tableChanged, 0, False)                 ' disabled
        Call Storage_VerifyColumn_Double(success, connection, clsDPExperiment.s_AdjustExperimentContributionCountThreshold, errorMessage, tableChanged, 0.0)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_FailCount, errorMessage, tableChanged, 0, False)
        Call Storage_VerifyColumn_Integer(success, connection, clsDPExperiment.s_PendingTaskPriorityUpdate, errorMessage, tableChanged, 0, False)
    End Sub
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        ' No later line sets this to False, so the function returns True whenever the body
        ' completes.
        Storage_Write_ClassSpecific = True

        ' The three string columns go through SetStringValue with the same 255 width the table
        ' check gives them. Every other field goes through Value. Each column checked in
        ' Storage_VerifyTable_ClassSpecific appears here once.
        dataWrapper.SetStringValue(s_Name, m_Name, 255)
        ' Only the three ID columns (ProjectID, ProcessingListID and DataAllocationID) pass True
        ' as the second Value argument. All other fields pass False.
        dataWrapper.Value(s_ProjectID, True) = m_ProjectID
        dataWrapper.Value(s_ProcessingListID, True) = m_ProcessingListID
        ' The value stored here is the number the State range filters in the query functions
        ' compare against.
        dataWrapper.Value(s_State, False) = m_State
        dataWrapper.Value(s_DataAllocationID, True) = m_DataAllocationID
        dataWrapper.Value(s_LastTaskGeneration_Time, False) = m_LastTaskGeneration_Time
        dataWrapper.Value(s_LastTaskGeneration_SecondsAllocated, False) = m_LastTaskGeneration_SecondsAllocated
        dataWrapper.Value(s_LastTaskGeneration_MaximumInputs, False) = m_LastTaskGeneration_MaximumInputs
        dataWrapper.Value(s_LastTaskGeneration_Flags, False) = m_LastTaskGeneration_Flags
        dataWrapper.Value(s_LastTaskEvolution_Time, False) = m_LastTaskEvolution_Time
        dataWrapper.Value(s_LastTaskEvolution_SecondsAllocated, False) = m_LastTaskEvolution_SecondsAllocated
        dataWrapper.Value(s_LastTaskEvolution_MaximumInputs, False) = m_LastTaskEvolution_MaximumInputs
        dataWrapper.Value(s_LastTaskEvolution_Flags, False) = m_LastTaskEvolution_Flags
        dataWrapper.Value(s_FirstProcessingTime, False) = m_FirstProcessingTime
        dataWrapper.Value(s_LastPauseStartTime, False) = m_LastPauseStartTime
        dataWrapper.Value(s_LastWorkUnitClaimedTime, False) = m_LastWorkUnitClaimedTime
        dataWrapper.Value(s_TotalPreviousPauseSeconds, False) = m_TotalPreviousPauseSeconds
        dataWrapper.SetStringValue(s_NotificationEmail, m_NotificationEmail, 255)
        dataWrapper.Value(s_Notes, False) = m_Notes
        dataWrapper.Value(s_LocalExperimentNumber, False) = m_LocalExperimentNumber
        dataWrapper.Value(s_LastLocalModelNumber, False) = m_LastLocalModelNumber
        dataWrapper.Value(s_LastLocalPartialModelNumber, False) = m_LastLocalPartialModelNumber
        dataWrapper.SetStringValue(s_HaltedReason, m_HaltedReason, 255)
        dataWrapper.Value(s_NeuralProcessingLevel, False) = m_NeuralProcessingLevel
        dataWrapper.Value(s_PreprocessingLevel, False) = m_PreprocessingLevel
        dataWrapper.Value(s_TemporalProcessingLevel, False) = m_TemporalProcessingLevel
        dataWrapper.Value(s_NeuralPotentialRatio, False) = m_NeuralPotentialRatio
        dataWrapper.Value(s_NeuralPotentialRatioUpdateTime, False) = m_NeuralPotentialRatioUpdateTime
        dataWrapper.Value(s_EvolveNNTopologyPriority, False) = m_EvolveNNTopologyPriority
        dataWrapper.Value(s_EvolveNNParameterPriority, False) = m_EvolveNNParameterPriority
        dataWrapper.Value(s_HaltExperimentTriggerLevel, False) = m_HaltExperimentTriggerLevel
        dataWrapper.Value(s_AdjustExperimentTriggerLevel, False) = m_AdjustExperimentTriggerLevel
        dataWrapper.Value(s_AdjustExperimentState, False) = m_AdjustExperimentState
        dataWrapper.Value(s_AdjustExperimentContributionCountThreshold, False) = m_AdjustExperimentContributionCountThreshold
        dataWrapper.Value(s_FailCount, False) = m_FailCount
        dataWrapper.Value(s_PendingTaskPriorityUpdate, False) = m_PendingTaskPriorityUpdate

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function ComboColumnForAdjustExperimentTriggerLevelForCombo() As clsNDComboColumn

        ' Builds an integer-valued column bound to s_AdjustExperimentTriggerLevel. It adds one
        ' value/label pair for each TriggerLevelEnum member from Early (0) to Never (3), with
        ' labels from TriggerLevelEnumString.
        ComboColumnForAdjustExperimentTriggerLevelForCombo = New clsNDComboColumn(clsDPExperiment.s_AdjustExperimentTriggerLevel, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For intTriggerLevel As Integer = CInt(TriggerLevelEnum.Early) To CInt(TriggerLevelEnum.Never)
            ComboColumnForAdjustExperimentTriggerLevelForCombo.AddComboValue(intTriggerLevel, TriggerLevelEnumString(intTriggerLevel))
        Next

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function ComboColumnForEvolutionPriorityForCombo() As clsNDComboColumn

        ' The column is bound to s_EvolveNNTopologyPriority. The loop adds VeryLow (0) through
        ' VeryHigh (4), labelled by EvolutionPriorityEnumString, and leaves out NumberOfLevels.
        ComboColumnForEvolutionPriorityForCombo = New clsNDComboColumn(clsDPExperiment.s_EvolveNNTopologyPriority, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For intEvolutionLevel As Integer = CInt(EvolutionPriorityEnum.VeryLow) To CInt(EvolutionPriorityEnum.VeryHigh)
            ComboColumnForEvolutionPriorityForCombo.AddComboValue(intEvolutionLevel, EvolutionPriorityEnumString(intEvolutionLevel))
        Next

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function ComboColumnForExperimentState() As clsNDComboColumn

        ' Loops from 0 through NumberOfStates minus one (10), so Unset and positions 5 and 9 also
        ' get entries, each labelled by ExperimentStateEnumString. The alias names add no entries
        ' because they share these numbers.
        ComboColumnForExperimentState = New clsNDComboColumn(clsDPExperiment.s_State, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For intState As Integer = CInt(ExperimentStateEnum.Unset) To CInt(ExperimentStateEnum.NumberOfStates) - 1
            ComboColumnForExperimentState.AddComboValue(intState, ExperimentStateEnumString(intState))
        Next

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function ComboColumnForHaltExperimentTriggerLevelForCombo() As clsNDComboColumn

        ' Uses the same Early-to-Never range (0 to 3) as the adjust trigger combo, but is bound to
        ' s_HaltExperimentTriggerLevel.
        ComboColumnForHaltExperimentTriggerLevelForCombo = New clsNDComboColumn(clsDPExperiment.s_HaltExperimentTriggerLevel, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For intTriggerLevel As Integer = CInt(TriggerLevelEnum.Early) To CInt(TriggerLevelEnum.Never)
            ComboColumnForHaltExperimentTriggerLevelForCombo.AddComboValue(intTriggerLevel, TriggerLevelEnumString(intTriggerLevel))
        Next

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function ComboColumnForNeuralProcessingLevelForCombo() As clsNDComboColumn

        ' The loop starts at LimitedSettings (1), so Unset cannot be chosen, and ends at
        ' ExpandedSettings (3).
        ComboColumnForNeuralProcessingLevelForCombo = New clsNDComboColumn(clsDPExperiment.s_NeuralProcessingLevel, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For intNeuralProcessingLevel As Integer = CInt(NeuralProcessingLevelEnum.LimitedSettings) To CInt(NeuralProcessingLevelEnum.ExpandedSettings)
            ComboColumnForNeuralProcessingLevelForCombo.AddComboValue(intNeuralProcessingLevel, NeuralProcessingLevelEnumString(intNeuralProcessingLevel))
        Next

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function ComboColumnForPreprocessingLevelForCombo() As clsNDComboColumn

        ' Offers NoPreprocessing (1) through ExpandedPreprocessing (4) and leaves out Unset, even
        ' though Unset is the column default.
        ComboColumnForPreprocessingLevelForCombo = New clsNDComboColumn(clsDPExperiment.s_PreprocessingLevel, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For intPreprocessingLevel As Integer = CInt(PreprocessingLevelEnum.NoPreprocessing) To CInt(PreprocessingLevelEnum.ExpandedPreprocessing)
            ComboColumnForPreprocessingLevelForCombo.AddComboValue(intPreprocessingLevel, PreprocessingLevelEnumString(intPreprocessingLevel))
        Next

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function ComboColumnForTemporalProcessingLevelForCombo() As clsNDComboColumn

        ' Offers None (1) through AllTemporal (4). Unset (0) is not listed even though it is the
        ' column default.
        ComboColumnForTemporalProcessingLevelForCombo = New clsNDComboColumn(clsDPExperiment.s_TemporalProcessingLevel, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For intTemporalProcessingLevel As Integer = CInt(TemporalProcessingLevelEnum.None) To CInt(TemporalProcessingLevelEnum.AllTemporal)
            ComboColumnForTemporalProcessingLevelForCombo.AddComboValue(intTemporalProcessingLevel, TemporalProcessingLevelEnumString(intTemporalProcessingLevel))
        Next

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForAllExperiments() As String
        ' Returns every row, including Unset and Deleted ones. The queries in this class name the
        ' table as Experiments in their FROM text while qualifying columns with
        ' Storage_TableNameConst, so both must name the same table for the qualified names to
        ' resolve.
        Return "SELECT * " & _
                "FROM Experiments"
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForActiveExperiments() As String
        ' CStr on an enum member gives its number, not its name. With Processing = 4 and Halted =
        ' 7, this filter keeps states 4, 5 and 6, so Halted and Paused (8) fall outside the active
        ' range.
        Return "SELECT * " & _
                "FROM Experiments " & _
                "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " >= " & CStr(ExperimentStateEnum.Processing) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " < " & CStr(clsDPExperiment.ExperimentStateEnum.Halted) & ")"
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForDeletePending() As String
        ' Selects rows in the Deleted state (10), which is the highest stored state number.
        Return "SELECT * " & _
                "FROM Experiments " & _
                "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " = " & CStr(ExperimentStateEnum.Deleted) & ")"
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForDisplay(ByVal projectID As Integer) As String

        ' Reads only the ID, Name and State columns for one project, sorted by name. The range
        ' from Created (1) up to but not including Deleted (10) keeps states 1 to 9 and drops
        ' Unset and deleted rows. projectID is an Integer, so CStr gives a bare number that needs
        ' no quoting in the SQL.
        Return "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
                                            clsDPDatabaseAccess.ConstructColumnNameForQuery(s_Name, Storage_TableNameConst, s_Name, True) & _
                                            clsDPDatabaseAccess.ConstructColumnNameForQuery(s_State, Storage_TableNameConst, s_State) & _
                    " FROM Experiments " & _
                    "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ProjectID) & " = " & CStr(projectID) & ") " & _
                        "AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " >= " & CStr(ExperimentStateEnum.Created) & ") " & _
                        "AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State) & " < " & CStr(ExperimentStateEnum.Deleted) & ") " & _
                    "ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name)

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForHaveAdjustedExperiments() As String
        ' Any nonzero AdjustExperimentState matches, so both Triggered (1) and ManuallyActivated
        ' (2) rows are returned, whatever their main State is.
        Return "SELECT *  " & _
                "FROM Experiments " & _
                    "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_AdjustExperimentState) & " <> " & CStr(AdjustExperimentStateEnum.Off) & ")"
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForAdjustExperimentContributionCountThreshold(ByVal experimentID As Integer) As String
        ' Returns only the threshold column, for the rows whose ID equals experimentID. An ID with
        ' no row gives an empty result.
        Return "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_AdjustExperimentContributionCountThreshold) & _
                    " FROM Experiments " & _
                        "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ID) & " = " & CStr(experimentID) & ")"
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForAdjustExperimentState(ByVal experimentID As Integer) As String
        ' Has the same shape as the threshold query but reads AdjustExperimentState, whose values
        ' are those of AdjustExperimentStateEnum.
        Return "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_AdjustExperimentState) & _
               " FROM Experiments " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ID) & " = " & CStr(experimentID) & ")"
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        ' Returns all columns of the rows with this ID. CStr of the Integer gives a plain numeric
        ' literal.
        Return "SELECT * " & _
               "FROM Experiments " & _
               "WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ID) & " = " & CStr(id)
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForNeedingProcessing() As String
        ' Matches only Processing (4), not the whole active range. Ascending
        ' LastWorkUnitClaimedTime puts the experiment whose work unit was claimed longest ago
        ' first, and a row still holding the #12/30/1899# default comes ahead of every claimed
        ' one.
        Return "SELECT * " & _
               "FROM Experiments " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " = " & CStr(ExperimentStateEnum.Processing) & ") " & _
               "ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_LastWorkUnitClaimedTime)
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForPendingRouting() As String
        ' The inner join keeps only experiments whose project exists and is DataCleaned. SELECT * over
        ' the join returns the columns of both tables, and both have ID and State columns.
        Return "SELECT * " & _
               "FROM (" & clsDPExperiment.Storage_TableNameConst & " " & _
                    "INNER JOIN Projects ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ProjectID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Projects", s_ID) & ") " & _
                    "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " = " & CStr(ExperimentStateEnum.PendingRouting) & ") " & _
                    "AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Projects", s_State) & " = " & CStr(clsDPProject.ProjectStateEnum.DataCleaned) & ")"

    End Function
    REM --------------------------------------------------------------------------------------------
    REM Processing states, order by last time
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForPendingTaskEvolution() As String

        ' Uses the same join and project filter as QueryStringForPendingRouting, but for
        ' Processing experiments, ordered by LastTaskEvolution_Time ascending so the experiment
        ' evolved longest ago comes first. s_ID and s_State are also used for the Projects
        ' columns, so both tables must use these column names.
        Return "SELECT * " & _
               "FROM (" & clsDPExperiment.Storage_TableNameConst & " " & _
                    "INNER JOIN Projects ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ProjectID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Projects", s_ID) & ") " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " = " & CStr(ExperimentStateEnum.Processing) & ") " & _
               "AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Projects", s_State) & " = " & CStr(clsDPProject.ProjectStateEnum.DataCleaned) & ") " & _
               "ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_LastTaskEvolution_Time)

    End Function
    REM --------------------------------------------------------------------------------------------
    REM Processing states, order by last time
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForPendingTaskGeneration() As String

        ' Matches the evolution query except that it orders by LastTaskGeneration_Time. Generation
        ' and evolution therefore each keep their own oldest-first order, driven by their own time
        ' column.
        Return "SELECT * " & _
               "FROM (" & clsDPExperiment.Storage_TableNameConst & " " & _
                    "INNER JOIN Projects ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ProjectID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Projects", s_ID) & ") " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " = " & CStr(ExperimentStateEnum.Processing) & ") " & _
               "AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Projects", s_State) & " = " & CStr(clsDPProject.ProjectStateEnum.DataCleaned) & ") " & _
               "ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_LastTaskGeneration_Time)

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForProcessingListID(ByVal listID As Integer) As String
        ' Matches on ProcessingListID alone, with no state filter, so deleted and unset
        ' experiments are returned too.
        Return "SELECT * " & _
               "FROM Experiments " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ProcessingListID) & " = " & CStr(listID) & ")"
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForProcessingListRequiresUpdate() As String
        ' Joins each experiment to its processing list and keeps those whose list has a
        ' DatabaseVersion lower than dbVersion_MakeLRSigmoidDefaultForClassification. Ordering by
        ' the list ID places rows of the same list next to each other.
        Return "SELECT * " & _
               "FROM (Experiments INNER JOIN ProcessingLists ON " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ProcessingListID) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingLists", s_ID) & ") " &
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingLists", "DatabaseVersion") & " < " & CStr(DatabaseVersionEnum.dbVersion_MakeLRSigmoidDefaultForClassification) & ") " &
               "ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "ProcessingLists", s_ID)
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForProjectID(ByVal projectID As Integer, Optional ByVal limitToVisible As Boolean = False) As String

        ' Without limitToVisible, every row of the project is returned, in any state and with no
        ' sort order.
        QueryStringForProjectID = "SELECT * " & _
               "FROM Experiments " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_ProjectID) & " = " & CStr(projectID) & ")"
        ' The visible filter uses > Created, so it keeps states 2 to 9 and drops Created rows as
        ' well, while QueryStringForDisplay starts at Created. It also appends ORDER BY Name,
        ' which must stay the last clause of the text.
        If limitToVisible = True Then
            QueryStringForProjectID = QueryStringForProjectID & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " > " & CStr(ExperimentStateEnum.Created) & ")" & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " < " & CStr(ExperimentStateEnum.Deleted) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_Name)
        End If

    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForState(ByVal state1 As ExperimentStateEnum, Optional ByVal state2 As ExperimentStateEnum = ExperimentStateEnum.Unset) As String
        ' state1 always filters. For example, QueryStringForState(Processing, Paused) gives State
        ' = 4 OR State = 8.
        QueryStringForState = "SELECT * " & _
               "FROM Experiments " & _
               "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " = " & CStr(state1) & ")"
        ' Unset marks that no second state was given, so Unset can only be queried as state1.
        If state2 <> ExperimentStateEnum.Unset Then
            QueryStringForState = QueryStringForState & " OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & " = " & CStr(state2) & ")"
        End If
    End Function
    REM --------------------------------------------------------------------------------------------
    REM
    REM --------------------------------------------------------------------------------------------
    Public Shared Function QueryStringForUndeletedExperiments() As String
        ' Keeps every row whose State is not 10, including Unset (0), Halted (7) and Paused (8)
        ' rows.
        Return "SELECT * " & _
                "FROM Experiments " & _
                    "WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", clsDPExperiment.Storage_TableNameConst, clsDPExperiment.s_State) & _
                             " <> " & CStr(clsDPExperiment.ExperimentStateEnum.Deleted) & ")"

    End Function
End Class
