' Holds the settings that split a data set's rows into training, cross-validation, testing and
' set-aside blocks, derives each block's row count and first row, and stores the settings through
' the clsDPObject storage overrides. The percentage and sequence setters rebalance the three
' percentages and then call UpdateRowCounts. UpdateRowCounts lays the blocks out in the available
' row window once SetTotalRows has supplied the row totals. For random or stratified data,
' GenerateRoutingTable shuffles source rows into target rows and saves that mapping in a routing
' table; stratified shuffles go through the nested StratificationClass and StratificationSegment
' helpers, and Storage_LoadRoutingTable reloads the table on demand. DataAllocationSetForRow
' routes a source row, rotates it for the current leave-N-out subtask, and tests it against the
' block ranges, so row queries depend on SetTotalRows, and for leave-N-out on SetSubtaskNumber,
' having run first.
Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' Instances carry two kinds of state: persisted settings (name, usage, type, percentages,
''' sequence, seed, passes, quality, system flag) and runtime row layout fields that SetTotalRows
''' and UpdateRowCounts fill. Storage_Write_ClassSpecific does not write the runtime fields.
''' </summary>
Friend Class clsDPDataAllocation
    Inherits clsDPObject

    ''' <summary>
    ''' Chooses between one fixed split and a rotating one, in which DataAllocationSetForRow moves
    ''' the testing block by one block per segment of subtasks.
    ''' </summary>
    Public Enum AllocationTypeEnum
        Standard
        LeaveNOut               ' data repeatedly split into training/cross-validation/test
        ''' <summary>
        ''' A count of the real types rather than a type of its own. ComboColumnForAllocationType
        ''' loops from 0 to this value minus 1, so each AllocationTypeEnumString array needs one
        ''' entry for every value before it.
        ''' </summary>
        NumberOfAllocations

    End Enum

    ''' <summary>
    ''' Values 0 to 5 index DataAllocationSetEnumString. DataAllocationSetForRow returns Training,
    ''' CrossVal, Testing or SetAside for any row.
    ''' </summary>
    Public Enum DataAllocationSetEnum
        Training
        CrossVal
        Testing
        SetAside
        All
        ''' <summary>
        ''' Covers the training and cross-validation blocks together. FirstRow gives the training
        ''' first row and NumberOfRows gives both counts added, so it is one contiguous range from
        ''' that row only when training directly precedes cross-validation, as in the default layout
        ''' and in Test_Train_CrossVal.
        ''' </summary>
        TrainingAndCrossVal
        ''' <summary>
        ''' Names the callers use. Validation is the cross validation set. The model and column
        ''' statistics hold the sets Training to SetAside, and the loops that run "Training To
        ''' Production/Total/Break" cover all of them, so those three end at SetAside (Total also
        ''' gives the project score, on the project's set-aside data). Predicted rows are the
        ''' model outputs of all rows.
        ''' </summary>
        Validation = CrossVal
        Production = SetAside
        Total = SetAside
        Break = SetAside
        Predicted = All
    End Enum

    ''' <summary>
    ''' The rows of the allocation display that DisplayValue takes (1 to 3).
    ''' </summary>
    Public Enum DataSetTypeEnum
        Training = 1
        CrossValidation = 2
        Testing = 3
    End Enum

    ''' <summary>
    ''' These are inclusive enum bounds. Training to CrossVal spans two sets, while the statistics
    ''' range Training to SetAside spans four, so moving either bound changes how many sets a loop
    ''' between them visits.
    ''' </summary>
    Public Const MINIMUM_ALLOCATION_ARRAY_SET As DataAllocationSetEnum = DataAllocationSetEnum.Training
    Public Const MAXIMUM_ALLOCATION_ARRAY_SET As DataAllocationSetEnum = DataAllocationSetEnum.CrossVal
    Public Const MINIMUM_STATISTICS_SET As DataAllocationSetEnum = DataAllocationSetEnum.Training
    Public Const MAXIMUM_STATISTICS_SET As DataAllocationSetEnum = DataAllocationSetEnum.SetAside

    ''' <summary>
    ''' Indexed by DataAllocationSetEnum value, so the six entries must stay in the enum's order.
    ''' The aliases Validation, Production, Total, Break and Predicted read the entry of the value
    ''' they equal, for example Production gives "Set-Aside".
    ''' </summary>
    Public Shared DataAllocationSetEnumString() As String = _
        {"Training", "Cross Validation", "Testing", "Set-Aside", "All", "Training/CrossVal"}

    ''' <summary>
    ''' Random and Stratified are the two lowest values. IsSequential treats every other value as
    ''' sequential, and QueryStringForDefaults splits stored rows at the Stratified value. The
    ''' sequential names list the blocks in row order, which UpdateRowCounts turns into first rows.
    ''' </summary>
    Public Enum DataSequenceEnum
        Random
        Stratified
        Train_CrossVal_Test
        Test_Train_CrossVal
        CrossVal_Train_Test
        Test_CrossVal_Train
        ''' <summary>
        ''' A count sentinel used by the combo column loops, not a selectable sequence.
        ''' </summary>
        NumberOfSequences
    End Enum
    ''' <summary>
    ''' The grid and combo labels are indexed by DataSequenceEnum value, with one entry per sequence
    ''' before NumberOfSequences.
    ''' </summary>
    Public Shared DataSequenceEnumStringForGrid() As String = _
        {"Random", "Stratified", "Train|CV|Test", "Test|Train|CV", "CV|Train|Test", "Test|CV|Train"}
    Public Shared DataSequenceEnumStringForCombo() As String = _
        {"Random Allocation", "Stratified Allocation", "Train | CrossVal | Test", "Test | Train | CrossVal", "CrossVal | Train | Test", "Test | CrossVal | Train"}

    ''' <summary>
    ''' Uses the same indexing as the combo labels, with six entries so every DataSequenceEnum value
    ''' below NumberOfSequences has a slot.
    ''' </summary>
    Public Shared DataSequenceEnumStringForSetAsideCombo() As String = _
        {"Random Allocation", "Stratified Allocation", "Optimization | Validation", "Validation | Optimization", "", ""}

    ''' <summary>
    ''' NotDefault (0) marks allocations a user made. QueryStringForSelection with excludeDefaults
    ''' keeps only rows stored with 0, and SetToSystemDefaults returns False when given it. The
    ''' other levels pick fixed percentage tables in SetToSystemDefaults.
    ''' </summary>
    Public Enum DefaultQualityEnum
        NotDefault
        Fastest
        Fast
        Regular
        Better
        Best
        NumberOfLevels
    End Enum
    ''' <summary>
    ''' Indexed by DefaultQualityEnum value. SetToSystemDefaults appends the entry to the generated
    ''' default name.
    ''' </summary>
    Public Shared DefaultQualityEnumString() As String = _
        {"None", "Fastest", "Fast", "Regular", "Better", "Best"}

    ''' <summary>
    ''' Selects which text DisplayValue returns for one of its three rows.
    ''' </summary>
    Public Enum DisplayValueEnum
        ChartLegend
        Label
        Percentage
        RowCount
    End Enum

    ''' <summary>
    ''' Usage changes behaviour in two ways. Project allocations drop the cross-validation share
    ''' when they are standard (see SetUsageType and SetAllocationType). Non-sequential experiment
    ''' allocations route rows through the routing table in DataAllocationSetForRow.
    ''' </summary>
    Public Enum UsageTypeEnum
        ProjectAllocation
        ExperimentAllocation
        NumberOfUsages
    End Enum
    ''' <summary>
    ''' Indexed by UsageTypeEnum value. ChangeToNew also reads the combo entry to build a draft
    ''' name.
    ''' </summary>
    Public Shared UsageTypeEnumStringForCombo() As String = _
        {"Project Allocation", "Experiment Allocation"}
    Public Shared UsageTypeEnumStringForGrid() As String = _
        {"Project", "Experiment"}

    ''' <summary>
    ''' The four AllocationTypeEnum string arrays are indexed by type value. DataAllocationTypeText
    ''' picks either the project array or the experiment array, according to usage.
    ''' </summary>
    Public Shared AllocationTypeEnumStringForCombo() As String = _
        {"Static Allocation", "Leave-N-Out"}
    Public Shared AllocationTypeEnumStringForGrid() As String = _
        {"Static", "Leave-N-Out"}
    Public Shared AllocationTypeEnumStringForProject() As String = _
        {"Set-Aside Verification", "Leave-N-Out Verification"}
    Public Shared AllocationTypeEnumStringForExperiment() As String = _
        {"Standard Training", "Leave-N-Out Training"}

    ''' <summary>
    ''' Tracks one desired class value during a stratified shuffle. It counts how many available
    ''' rows carry the class and splits that count among the segments in proportion to their
    ''' percentages. It then hands out a segment number for each successive row of the class, in a
    ''' shuffled order.
    ''' </summary>
    Private Class StratificationClass
        ''' <summary>
        ''' Starts at 1 because GenerateShuffleTable creates the object on a class's first row and
        ''' calls IncrementCount only for later rows. After counting, it therefore equals the
        ''' class's row count.
        ''' </summary>
        Private m_Count As Integer = 1
        ''' <summary>
        ''' A permutation of 0 to m_Count - 1, built by InitializeShuffleArray.
        ''' </summary>
        Private m_ShuffleArray() As Integer
        ''' <summary>
        ''' Holds the segment number for each position in the class's row order. NextSegmentForClass
        ''' reads it from position 0 upward.
        ''' </summary>
        Private m_RowSegmentArray() As Integer
        ''' <summary>
        ''' How many of this class's rows each segment receives. The entries add up to m_Count when
        ''' initialization succeeds.
        ''' </summary>
        Private m_SegmentCountArray() As Integer
        ''' <summary>
        ''' The next position NextSegmentForClass will read.
        ''' </summary>
        Private m_Cursor As Integer = 0

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Rows of this class found in the available window so far.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return m_Count
            End Get
        End Property
        Public Sub IncrementCount()
            m_Count += 1
        End Sub

        ''' <summary>
        ''' Runs the three steps in the order they depend on each other, because the row segment
        ''' lookup needs both the shuffle and the per-segment counts. The ElseIf chain stops at the
        ''' first failing step, and sError names that step.
        ''' </summary>
        Public Function Initialize(ByVal randomSeed As Long, ByVal stratSegments As List(Of StratificationSegment), _
                                   ByVal isLastClass As Boolean) As Boolean
            Dim success As Boolean = True
            Dim sError As String = ""
            If (Not InitializeShuffleArray(randomSeed)) Then
                sError = "InitializeShuffleArray failed."
                success = False
            ElseIf (Not InitializeSegmentCountArray(stratSegments, isLastClass)) Then
                sError = "InitializeSegmentCountArray failed."
                success = False
            ElseIf (Not InitializeRowSegmentArray()) Then
                sError = "InitializeRowSegmentArray failed."
                success = False
            End If

            ' Hands the outcome and sError to General_GenerateFailMessage. sError stays empty on
            ' success.
            General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, sError, "")

            Return success
        End Function

        ''' <summary>
        ''' Lays the segment counts end to end as ranges of positions, then gives each shuffled
        ''' value the segment whose range holds it. Each segment gets exactly its count, but at
        ''' random positions in the class order. Example: counts {3, 1, 2} give ranges 0-2, 3 and
        ''' 4-5, so a shuffled value of 4 lands in segment 2. A value falls outside every range only
        ''' when the counts add up to less than m_Count, and the method then returns False.
        ''' </summary>
        Public Function InitializeRowSegmentArray() As Boolean
            Dim success As Boolean = True
            ' Sized to one entry per row of the class.
            ReDim Preserve m_RowSegmentArray(m_Count - 1)
            For rowOffset = 0 To m_ShuffleArray.Count - 1
                Dim segmentRowStart As Integer = 0
                Dim segmentRowEnd As Integer
                Dim rowFound As Boolean = False
                For segment = 0 To m_SegmentCountArray.Count - 1
                    segmentRowEnd = segmentRowStart + m_SegmentCountArray(segment) - 1
                    If (m_ShuffleArray(rowOffset) >= segmentRowStart) AndAlso (m_ShuffleArray(rowOffset) <= segmentRowEnd) Then
                        m_RowSegmentArray(rowOffset) = segment
                        rowFound = True
                        Exit For
                    End If
                    segmentRowStart = segmentRowEnd + 1
                Next
                If (Not rowFound) Then
                    success = False
                    Exit For
                End If
            Next

            Return success
        End Function

        ''' <summary>
        ''' Splits the class's rows among the segments. Each segment first gets the floor of m_Count
        ''' times its fraction, cut back so the class total never passes m_Count and the segment's
        ''' running tally across classes never passes its desired count. Leftover rows then go one
        ''' at a time to the eligible segment with the lowest m_AdjustmentCount per unit of
        ''' percentage. The tallies in stratSegments are shared by all classes, so classes
        ''' initialized earlier use up segment room first.
        ''' </summary>
        Public Function InitializeSegmentCountArray(ByVal stratSegments As List(Of StratificationSegment), _
                                                    ByVal isLastClass As Boolean) As Boolean
            Dim success As Boolean = True
            Dim sError As String = ""
            If (stratSegments Is Nothing) Then
                success = False
                sError = "stratSegments not defined"
            Else

                ReDim Preserve m_SegmentCountArray(stratSegments.Count - 1)
                Dim segmentRowTotal As Integer = 0

                For segment = 0 To stratSegments.Count - 1
                    ' m_Percentage is a fraction, not a percentage, because GenerateShuffleTable
                    ' divides by 100. Example: a class of 10 rows with fractions 0.5, 0.25 and
                    ' 0.25 gets 5, 2 and 2, leaving 1 row for the leftover loop.
                    m_SegmentCountArray(segment) = CInt(Math.Floor(m_Count * stratSegments(segment).m_Percentage))
                    ' Keeps the running total within the class's rows in case the fractions add up
                    ' to more than 1.
                    If (segmentRowTotal + m_SegmentCountArray(segment) > m_Count) Then
                        m_SegmentCountArray(segment) = m_Count - segmentRowTotal
                    End If
                    ' Keeps the segment from taking more rows than its block holds across all
                    ' classes.
                    If (m_SegmentCountArray(segment) + stratSegments(segment).m_Count > stratSegments(segment).m_DesiredCount) Then
                        m_SegmentCountArray(segment) = stratSegments(segment).m_DesiredCount - stratSegments(segment).m_Count
                    End If
                    stratSegments(segment).m_Count += m_SegmentCountArray(segment)
                    segmentRowTotal += m_SegmentCountArray(segment)
                Next
                ' Each pass places one leftover row, so the loop runs at most as many times as
                ' rows were lost to flooring or clipping. It stops early on failure.
                While (success AndAlso (segmentRowTotal < m_Count))
                    Dim segmentWithMostPercentUnderused As Integer = -1
                    For segment = 0 To stratSegments.Count - 1
                        If (stratSegments(segment).m_Percentage > 0) AndAlso _
                            (stratSegments(segment).m_Count < stratSegments(segment).m_DesiredCount) Then
                            ' The comparison is strictly less-than, so on a tie the first eligible
                            ' segment wins. Continuing the example: all adjustment counts are 0,
                            ' so segment 0 takes the spare row and its ratio becomes 1 / 0.5 = 2.
                            ' The next class's spare row then goes to segment 1, whose ratio is 0.
                            ' Spare rows therefore spread across segments roughly in proportion to
                            ' their percentages.
                            If (segmentWithMostPercentUnderused = -1) OrElse _
                                (stratSegments(segment).m_AdjustmentCount / stratSegments(segment).m_Percentage) < _
                                    (stratSegments(segmentWithMostPercentUnderused).m_AdjustmentCount / stratSegments(segmentWithMostPercentUnderused).m_Percentage) Then
                                segmentWithMostPercentUnderused = segment
                            End If
                        End If
                    Next
                    ' No segment has both a positive share and room left, so the remaining rows
                    ' have nowhere to go. The message records each segment's fraction, tally,
                    ' desired count and adjustment count.
                    If (segmentWithMostPercentUnderused = -1) Then
                        success = False
                        sError = "Could not allocate leftover rows in " & stratSegments.Count & " segments: "
                        For segment = 0 To stratSegments.Count - 1
                            sError &= " " & segment & ":P=" & stratSegments(segment).m_Percentage.ToString("F3") & _
                                  ",C=" & stratSegments(segment).m_Count & _
                                  ",DC=" & stratSegments(segment).m_DesiredCount & _
                                  ",AC=" & stratSegments(segment).m_AdjustmentCount
                        Next
                    Else
                        ' Both the class's count and the shared segment tally grow.
                        ' m_AdjustmentCount records the extra row so this segment ranks lower for
                        ' the next spare row.
                        m_SegmentCountArray(segmentWithMostPercentUnderused) += 1
                        stratSegments(segmentWithMostPercentUnderused).m_Count += 1
                        segmentRowTotal += 1
                        stratSegments(segmentWithMostPercentUnderused).m_AdjustmentCount += 1
                    End If
                End While

                ' A final check that all the class's rows are placed, which
                ' InitializeRowSegmentArray relies on.
                If (segmentRowTotal <> m_Count) Then
                    success = False
                    sError &= "totalSegmentRowCount=" & segmentRowTotal & ", Count=" & m_Count
                End If
            End If

            General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, sError, "")

            Return success
        End Function

        ''' <summary>
        ''' An inside-out Fisher-Yates shuffle. Each step picks a slot from 0 to index, moves that
        ''' slot's value to position index and writes index into the slot, yielding a permutation of
        ''' 0 to m_Count - 1. Example with 2 rows: index 0 gives {0}, and if index 1 draws 0 the
        ''' array becomes {1, 0}. The Random is seeded from randomSeed, so the same seed and count
        ''' reproduce the same order.
        ''' </summary>
        Public Function InitializeShuffleArray(ByVal randomSeed As Long) As Boolean
            Dim success As Boolean = True

            ReDim Preserve m_ShuffleArray(m_Count - 1)


            ' CInt raises an OverflowException for a seed outside the Integer range.
            Dim randomGenerator As New Random(CInt(randomSeed))
            For index = 0 To m_Count - 1
                ' Random.Next(n) returns 0 to n - 1, so randomRead ranges over 0 to index,
                ' including index itself.
                Dim randomRead As Integer = randomGenerator.Next(index + 1)

                m_ShuffleArray(index) = m_ShuffleArray(randomRead)
                m_ShuffleArray(randomRead) = index
            Next
            Return success
        End Function

        ''' <summary>
        ''' Returns the segment for the next row of this class, or -1 once all m_Count rows have
        ''' been handed out. GenerateShuffleTable calls it once per row of the class and uses the
        ''' result as a list index, which is why the count from the first pass must match.
        ''' </summary>
        Public Function NextSegmentForClass() As Integer
            Dim nextSegment As Integer

            If (m_Cursor < m_Count) Then
                nextSegment = m_RowSegmentArray(m_Cursor)
                m_Cursor += 1
            Else
                nextSegment = -1
            End If

            Return nextSegment
        End Function

        ''' <summary>
        ''' Rewinds to the first position so the same segment sequence is handed out again.
        ''' </summary>
        Public Function ResetCursor() As Boolean
            m_Cursor = 0
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Represents one target block: training, validation, testing, or one leave-N-out block. Its
    ''' public tallies are shared by every StratificationClass during initialization. Its own
    ''' shuffle spreads the rows it receives across random positions inside the block, starting at
    ''' m_StartOffset.
    ''' </summary>
    Private Class StratificationSegment
        ''' <summary>
        ''' Rows promised to this segment so far by all classes. InitializeSegmentCountArray keeps
        ''' it at or below m_DesiredCount.
        ''' </summary>
        Public m_Count As Integer = 0
        ''' <summary>
        ''' The segment's capacity in rows, which is the size of the block.
        ''' </summary>
        Public m_DesiredCount As Integer
        ''' <summary>
        ''' The segment's share as a fraction from 0 to 1. A segment with 0 never receives spare
        ''' rows.
        ''' </summary>
        Public m_Percentage As Double
        ''' <summary>
        ''' Spare rows given beyond the floored share, used to rank segments for the next spare row.
        ''' </summary>
        Public m_AdjustmentCount As Integer

        ''' <summary>
        ''' A permutation of 0 to m_DesiredCount - 1 that gives the order in which positions in the
        ''' block are filled.
        ''' </summary>
        Private m_ShuffleArray() As Integer
        ''' <summary>
        ''' The first target row of the block.
        ''' </summary>
        Private m_StartOffset As Integer
        Private m_Cursor As Integer

        ''' <summary>
        ''' startOffset arrives as a Long and is narrowed with CInt, so it must fit in an Integer.
        ''' </summary>
        Public Sub New(ByVal desiredCount As Integer, _
                   ByVal desiredPercentage As Double, _
                   ByVal randomSeed As Long, _
                   ByVal startOffset As Long)
            m_DesiredCount = desiredCount
            m_Percentage = desiredPercentage
            m_StartOffset = CInt(startOffset)
            m_AdjustmentCount = 0

            ' The shuffle is built at construction, so the seed passed here fixes where rows land
            ' inside the block.
            InitializeShuffleArray(randomSeed)
        End Sub

        ''' <summary>
        ''' Uses the same inside-out shuffle as StratificationClass.InitializeShuffleArray, over the
        ''' block's positions. A desired count of 0 redimensions to an empty array and the loop does
        ''' not run, which is how a zero-percent cross-validation block is represented.
        ''' </summary>
        Public Function InitializeShuffleArray(ByVal randomSeed As Long) As Boolean
            Dim success As Boolean = True

            ReDim Preserve m_ShuffleArray(m_DesiredCount - 1)

            Dim randomGenerator As New Random(CInt(randomSeed))
            For index = 0 To m_DesiredCount - 1
                Dim randomRead As Integer = randomGenerator.Next(index + 1)

                m_ShuffleArray(index) = m_ShuffleArray(randomRead)
                m_ShuffleArray(randomRead) = index
            Next
            Return success
        End Function

        ''' <summary>
        ''' Returns the target row for the next row routed into this block: the shuffled position
        ''' plus the block start. Example: start 70 and shuffle {2, 0, 1} give 72, then 70, then 71,
        ''' and then -1 once the block is full.
        ''' </summary>
        Public Function NextRowForSegment() As Integer
            Dim nextRow As Integer

            If (m_Cursor < m_DesiredCount) Then
                nextRow = m_ShuffleArray(m_Cursor) + m_StartOffset
                m_Cursor += 1
            Else
                nextRow = -1
            End If

            Return nextRow
        End Function

        ''' <summary>
        ''' Rewinds so the block's positions are handed out again from the first shuffled one.
        ''' </summary>
        Public Function ResetCursor() As Boolean
            m_Cursor = 0
            Return True
        End Function
    End Class

#Region "Constructors"
    ''' <summary>
    ''' Creates an empty instance. The False passed to the base is the deferAddToDatabase flag that
    ''' the third constructor forwards.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' Loads the settings from dataWrapper through the base Storage_Reload. The row layout fields
    ''' are not among the stored columns, so they need SetTotalRows afterwards.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Builds a system default allocation and, unless deferAddToDatabase is True, adds it to
    ''' storage straight away. The defaults are set first so the added record carries them.
    ''' </summary>
    Public Sub New(ByVal usageType As UsageTypeEnum, _
                   ByVal defaultQuality As DefaultQualityEnum, _
                   ByVal sequential As Boolean, _
                   Optional ByVal deferAddToDatabase As Boolean = False, _
                   Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(deferAddToDatabase)
        SetToSystemDefaults(usageType, defaultQuality, sequential)

        If (Not deferAddToDatabase) Then
            Storage_Add(connection, "")
        End If
    End Sub

    ''' <summary>
    ''' Turns the object into an unsaved user allocation: ID 0, deferred add, user-owned, not a
    ''' default, and flagged as changed. The current percentages and sequence are kept.
    ''' </summary>
    Public Function ChangeToNew() As Boolean
        Dim success As Boolean = True

        m_ID = 0
        m_DeferAddToDatabase = True
        m_IsSystemAllocation = False
        m_DefaultQuality = DefaultQualityEnum.NotDefault
        m_HasPendingChanges = True

        ' The draft name becomes, for example, "My Project Allocation". It is then made unique
        ' against the Name column of DataAllocations.
        m_Name = "My " & UsageTypeEnumStringForCombo(CInt(m_UsageType))
        m_Name = Database_GenerateUniqueName(m_Name, Storage_TableNameConst, s_Name, "", "", "", "", Nothing)

        Return success
    End Function

    ''' <summary>
    ''' Performs the same reset as ChangeToNew but keeps the current name. A name holding
    ''' DEFAULT_PREFIX loses its first DEFAULT_PREFIX.Length characters and gains "My ", so
    ''' "(Default) Sequential Data - Fast" becomes "My Sequential Data - Fast". The substring step
    ''' assumes the prefix sits at the start, which is where SetToSystemDefaults puts it.
    ''' </summary>
    Public Function ChangeToUnsavedCopy() As Boolean
        Dim success As Boolean = True

        m_ID = 0
        m_DeferAddToDatabase = True
        m_IsSystemAllocation = False
        m_DefaultQuality = DefaultQualityEnum.NotDefault
        m_HasPendingChanges = True

        If m_Name.Contains(DEFAULT_PREFIX) Then
            m_Name = "My " & m_Name.Substring(DEFAULT_PREFIX.Length)
        End If
        m_Name = Database_GenerateUniqueName(m_Name, Storage_TableNameConst, s_Name, "", "", "", "", Nothing)

        Return success
    End Function

    ''' <summary>
    ''' Restores blank settings after the base Clear_Object. The routing table reference and its IDs
    ''' are dropped, so Storage_LoadRoutingTable cannot fetch a table again until
    ''' SetRoutingTableInformation runs.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Dim success As Boolean = True

        success = Clear_Object()

        m_Name = ""
        m_UsageType = UsageTypeEnum.ExperimentAllocation
        m_AllocationType = AllocationTypeEnum.Standard
        m_TrainingSetPercent = 0
        m_CrossValidationSetPercent = 0
        m_TestingSetPercent = 0
        m_DataSequence = DataSequenceEnum.Random
        ' Seed 1 and one pass per iteration match the values SetToSystemDefaults uses.
        m_RandomizationSeed = 1
        m_TrainingPassesPerIteration = 1
        m_DefaultQuality = DefaultQualityEnum.NotDefault
        m_IsSystemAllocation = False

        m_TotalRows = 0
        m_TotalAvailableRows = 0
        m_FirstAvailableRow = 0

        m_TrainingSetRows = 0
        m_CrossValidationSetRows = 0
        m_TestingSetRows = 0

        m_TrainingSetFirstRow = 0
        m_CrossValidationSetFirstRow = 0
        m_TestingSetFirstRow = 0

        m_SubtaskNumber = 0

        m_RoutingTableProjectID = 0
        m_RoutingTableExperimentID = 0
        m_RoutingTable = Nothing
        m_RoutingTableLoadedLocally = False

        m_HasPendingChanges = False

        Return success
    End Function

    ''' <summary>
    ''' Compares only the nine stored settings a user can edit; ID, default quality, the system flag
    ''' and all row layout fields are ignored. Percentages are compared as exact Doubles, so 33.3
    ''' and 33.300000001 count as different.
    ''' </summary>
    Public Function IsEquivalent(ByVal ts As clsDPDataAllocation) As Boolean
        Dim equivalent As Boolean = True

        If m_Name <> ts.m_Name OrElse _
            m_UsageType <> ts.m_UsageType OrElse _
            m_AllocationType <> ts.m_AllocationType OrElse _
            m_TrainingSetPercent <> ts.m_TrainingSetPercent OrElse _
            m_CrossValidationSetPercent <> ts.m_CrossValidationSetPercent OrElse _
            m_TestingSetPercent <> ts.m_TestingSetPercent OrElse _
            m_DataSequence <> ts.m_DataSequence OrElse _
            m_RandomizationSeed <> ts.m_RandomizationSeed OrElse _
            m_TrainingPassesPerIteration <> ts.m_TrainingPassesPerIteration Then
            equivalent = False
        End If

        Return equivalent
    End Function

    ''' <summary>
    ''' Releases the base resources first, then lets go of the routing table. The field is cleared
    ''' before the release call, so no reference remains even if the release fails.
    ''' </summary>
    Public Overrides Function ReleaseResources() As Boolean
        Dim success As Boolean = MyBase.ReleaseResources()

        Try
            If (m_RoutingTable IsNot Nothing) Then

                Dim routingTable = m_RoutingTable
                m_RoutingTable = Nothing
                ' The table is released only when m_RoutingTableLoadedLocally is set, which
                ' Storage_LoadRoutingTable does when it fetches the table. Otherwise the reference
                ' is only dropped.
                If (m_RoutingTableLoadedLocally) Then
                    If (Not routingTable.ReleaseResources()) Then
                        success = False
                    End If
                    m_RoutingTableLoadedLocally = False
                End If
            End If

        Catch excep As Exception
            ' An exception during release is turned into a False result rather than propagating.
            success = False
        End Try


        Return success
    End Function

    ''' <summary>
    ''' Fills a system allocation from a fixed table keyed by usage and quality. NotDefault falls to
    ''' Case Else and returns False, after the sequence and seed have already been set. The values
    ''' go in through SetToDefaultValues, so no rebalancing or row count update happens here.
    ''' </summary>
    Public Function SetToSystemDefaults(ByVal usageType As UsageTypeEnum, _
                                        ByVal defaultQuality As DefaultQualityEnum, _
                                        ByVal sequential As Boolean) As Boolean
        Dim success As Boolean = True

        m_UsageType = usageType
        m_IsSystemAllocation = True

        m_DefaultQuality = defaultQuality
        ' Sequential defaults use the plain Train_CrossVal_Test layout. The others use Stratified,
        ' which needs class labels when GenerateRoutingTable runs.
        If (sequential) Then
            m_DataSequence = DataSequenceEnum.Train_CrossVal_Test
        Else
            m_DataSequence = DataSequenceEnum.Stratified
        End If

        m_RandomizationSeed = 1
        If (usageType = UsageTypeEnum.ExperimentAllocation) Then
            m_AllocationType = AllocationTypeEnum.Standard
            Select Case defaultQuality
                Case DefaultQualityEnum.Fastest
                    ' The experiment percentages add up to 100 except for Fast, whose 33/33/33
                    ' adds up to 99. UpdateRowCounts then rounds testing separately and the spare
                    ' 1% of rows counts as set-aside: 1000 rows give 330, 330 and 330, with 10
                    ' set-aside.
                    success = SetToDefaultValues(25, 25, 50, 1)
                Case DefaultQualityEnum.Fast
                    success = SetToDefaultValues(33, 33, 33, 1)
                Case DefaultQualityEnum.Regular
                    success = SetToDefaultValues(50, 25, 25, 1)
                Case DefaultQualityEnum.Better
                    success = SetToDefaultValues(60, 20, 20, 1)
                Case DefaultQualityEnum.Best
                    success = SetToDefaultValues(70, 15, 15, 1)
                Case Else
                    success = False ' fail - not expecting defaultQualityEnum.notdefault
            End Select
        Else
            ' Project defaults: the standard levels have no cross-validation share. The
            ' leave-N-out levels use testing shares of 10, 5 and 1, which LeaveNOutSegments turns
            ' into 10, 20 and 100 segments.
            Select Case defaultQuality
                Case DefaultQualityEnum.Fastest
                    m_AllocationType = AllocationTypeEnum.Standard
                    success = SetToDefaultValues(50, 0, 50, 1)
                Case DefaultQualityEnum.Fast
                    m_AllocationType = AllocationTypeEnum.Standard
                    success = SetToDefaultValues(75, 0, 25, 1)
                Case DefaultQualityEnum.Regular
                    m_AllocationType = AllocationTypeEnum.LeaveNOut
                    success = SetToDefaultValues(70, 20, 10, 1)
                Case DefaultQualityEnum.Better
                    m_AllocationType = AllocationTypeEnum.LeaveNOut
                    success = SetToDefaultValues(75, 20, 5, 1)
                Case DefaultQualityEnum.Best
                    m_AllocationType = AllocationTypeEnum.LeaveNOut
                    success = SetToDefaultValues(80, 19, 1, 1)
                Case Else
                    success = False ' fail - not expecting defaultQualityEnum.notdefault
            End Select
        End If

        ' Builds names such as "(Default) Non-Sequential Data - Best". ChangeToUnsavedCopy relies
        ' on DEFAULT_PREFIX leading the name.
        m_Name = DEFAULT_PREFIX
        If (sequential) Then
            m_Name &= "Sequential"
        Else
            m_Name &= "Non-Sequential"
        End If
        m_Name &= " Data - " & DefaultQualityEnumString(CInt(defaultQuality))

        Return success
    End Function

    ''' <summary>
    ''' Assigns the four values as given, without range checks, rebalancing or UpdateRowCounts, and
    ''' without setting m_HasPendingChanges.
    ''' </summary>
    Public Function SetToDefaultValues(ByVal trainingPercent As Double, _
                                       ByVal crossValPercent As Double, _
                                       ByVal testingPercent As Double, _
                                       ByVal trainingPasses As Integer) As Boolean
        Dim success As Boolean = True

        m_TrainingSetPercent = trainingPercent
        m_CrossValidationSetPercent = crossValPercent
        m_TestingSetPercent = testingPercent
        m_TrainingPassesPerIteration = trainingPasses

        Return success
    End Function

#End Region

#Region "Constants"
    Public Const Object_ClassNameConst As String = "clsDPDataAllocation"
    Public Const Object_ClassFriendlyNameConst As String = "Data Allocation"
    Public Const Storage_TableNameConst As String = "DataAllocations"
    Public Const DATA_THRESHOLD_SMALL As Integer = 1000
    Public Const DATA_THRESHOLD_BIG As Integer = 100000
    ''' <summary>
    ''' Marks system default names. SetToSystemDefaults puts it at the start of the name and
    ''' ChangeToUnsavedCopy strips it.
    ''' </summary>
    Public Const DEFAULT_PREFIX As String = "(Default) "
    Public Const CHARACTERISTICS_SET As DataAllocationSetEnum = DataAllocationSetEnum.Training
    Public Const OPTIMIZATION_SET As DataAllocationSetEnum = DataAllocationSetEnum.Testing
    Public Const PROJECT_SET As DataAllocationSetEnum = DataAllocationSetEnum.SetAside
#End Region


#Region "Properties"

    Public Overrides ReadOnly Property Object_ClassID As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.TrainingSet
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

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, _
                                                                        Optional ByVal includeTypeForEmail As Boolean = False, _
                                                                        Optional ByVal includeParents As Boolean = False) As String
        Get
            ' All three options are ignored, and the text is built from the ID alone.
            Return "Data Allocation ID#" & m_ID
        End Get
    End Property

    ''' <summary>
    ''' Appends the row layout only once SetTotalRows has given a positive total. Each key
    ''' abbreviates the field beside it: TR is total rows, TAR available rows, FAR first available
    ''' row, then rows and first row for training, validation and testing.
    ''' </summary>
    Public Overrides ReadOnly Property ReportString() As String
        Get
            Dim reportText As String = Description

            If (m_TotalRows > 0) Then
                reportText &= ",STN=" & m_SubtaskNumber & _
                                ",TR=" & m_TotalRows & _
                                ",TAR=" & m_TotalAvailableRows & _
                                ",FAR=" & m_FirstAvailableRow
                reportText &= ",TrR=" & m_TrainingSetRows & _
                                ",TrF=" & m_TrainingSetFirstRow
                reportText &= ",CVR=" & m_CrossValidationSetRows & _
                                ",CVF=" & m_CrossValidationSetFirstRow
                reportText &= ",TeR=" & m_TestingSetRows & _
                                ",TeF=" & m_TestingSetFirstRow
            End If


            Return reportText
        End Get
    End Property

    Public Const s_AllocationType As String = "AllocationType"
    Protected m_AllocationType As AllocationTypeEnum
    Public ReadOnly Property AllocationType As AllocationTypeEnum
        Get
            Return m_AllocationType
        End Get
    End Property
    ''' <summary>
    ''' Project allocations tie cross-validation to the type: standard has none, while leave-N-out
    ''' takes half of the testing share. Example: 70/0/30 switched to leave-N-out calls
    ''' SetCrossValidationSetPercent(15), which recomputes testing as 100 - (70 + 15) = 15, giving
    ''' 70/15/15.
    ''' </summary>
    Public Function SetAllocationType(ByVal value As AllocationTypeEnum) As Boolean
        Dim success As Boolean = True

        If m_AllocationType <> value Then
            m_AllocationType = value

            If (m_UsageType = UsageTypeEnum.ProjectAllocation) Then
                If (m_AllocationType = AllocationTypeEnum.Standard) Then
                    If (m_CrossValidationSetPercent > 0) Then
                        SetCrossValidationSetPercent(0)
                    End If
                Else
                    If (m_CrossValidationSetPercent = 0) Then
                        SetCrossValidationSetPercent(m_TestingSetPercent / 2)
                    End If
                End If
            End If

            m_HasPendingChanges = True
        End If

        Return success
    End Function

    Public ReadOnly Property CrossValidationSetFirstRow() As Long
        Get
            Return m_CrossValidationSetFirstRow
        End Get
    End Property

    Public Const s_CrossValidationSetPercent As String = "CrossValidationSetPercent"
    Protected m_CrossValidationSetPercent As Double
    Public ReadOnly Property CrossValidationSetPercent() As Double
        Get
            Return m_CrossValidationSetPercent
        End Get
    End Property
    ''' <summary>
    ''' Accepts 0 to 98 and gives testing the remainder. If testing would drop below 1, it is pinned
    ''' at 1 and training becomes 99 - value. Example: 70/20/10 set to 40 gives testing -10, so the
    ''' result is 59/40/1. Row counts are then recomputed, and m_HasPendingChanges is set even if
    ''' UpdateRowCounts fails.
    ''' </summary>
    Public Function SetCrossValidationSetPercent(ByVal value As Double) As Boolean
        Dim success As Boolean = True

        If value < 0 OrElse value > 98 Then
            success = False
        ElseIf m_CrossValidationSetPercent <> value Then
            m_CrossValidationSetPercent = value

            m_TestingSetPercent = 100 - (m_TrainingSetPercent + m_CrossValidationSetPercent)
            If (m_TestingSetPercent < 1) Then
                m_TestingSetPercent = 1
                m_TrainingSetPercent = 99 - value
            End If

            success = UpdateRowCounts()

            m_HasPendingChanges = True
        End If

        Return success
    End Function


    Public ReadOnly Property CrossValidationSetRows() As Long
        Get
            Return m_CrossValidationSetRows
        End Get
    End Property

    ''' <summary>
    ''' Summarises how training proceeds: leave-N-out rotation, validation-based stopping when a
    ''' validation share exists, or a fixed epoch count. Project allocations describe retraining or
    ''' set-aside verification instead.
    ''' </summary>
    Public ReadOnly Property DataAllocationInfo() As String
        Get
            Dim infoString As String = ""

            If (m_UsageType = UsageTypeEnum.ExperimentAllocation) Then
                If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
                    infoString = "Rotate Data in " & LeaveNOutSegments & " Segments"
                Else
                    If (CrossValidationSetPercent > 0) Then
                        infoString = "Train until Validation Set Degrades"
                    Else
                        infoString = "Train for Fixed Number of Epochs"
                    End If
                End If
            Else
                If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
                    infoString = "Retrain all Data in " & LeaveNOutSegments & " Segments"
                Else
                    infoString = "Set Aside Data for Verification"
                End If
            End If
            If (m_TrainingPassesPerIteration > 1) Then
                infoString &= " (" & m_TrainingPassesPerIteration & " Passes)"
            End If

            Return infoString
        End Get
    End Property
    ''' <summary>
    ''' Works out which set a source row belongs to and its offset within that set. Non-sequential
    ''' experiment allocations first map the row to its target row through the routing table; this
    ''' is skipped when overrideRoutingTable is True, as GenerateRoutingTable does with rows that
    ''' are already target rows. A leave-N-out subtask then shifts the row. The result is tested
    ''' against the training, validation and testing ranges in that order, and anything outside them
    ''' is SetAside.
    ''' </summary>
    Public Function DataAllocationSetForRow(ByVal rowNumber As Long, _
                                            Optional ByRef allocationSetOffset As Long = 0, _
                                            Optional ByVal overrideTrainingSetRows As Integer = 0, _
                                            Optional ByVal overrideRoutingTable As Boolean = False, _
                                            Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) _
                                            As DataAllocationSetEnum
        Dim targetRowNumber As Long = rowNumber
        If Not IsSequential AndAlso UsageType = UsageTypeEnum.ExperimentAllocation AndAlso _
            Not overrideRoutingTable Then
            rowNumber = RoutingTableTargetRowForSourceRow(rowNumber, connection)
        End If
        ' A negative row means the routing lookup failed. It is reported as SetAside with an
        ' offset of -1.
        If rowNumber >= 0 Then
            ' Rotation applies only to a leave-N-out subtask and only to rows inside the available
            ' count. Shifting every row back by segment × testing rows and wrapping at
            ' m_TotalAvailableRows moves the testing window. Example: 100 available rows at
            ' 70/20/10 in Train_CrossVal_Test order with one pass. Subtask 1 gives an offset of
            ' 10, so row 5 becomes 95 and falls in testing (90-99), while row 95 becomes 85 and
            ' falls in validation. Subtask k thus tests rows (k - 1) × 10 to k × 10 - 1.
            If (m_SubtaskNumber > 0) AndAlso (LeaveNOutSegmentForSubtaskNumber(0) > 0) _
                AndAlso (rowNumber < m_TotalAvailableRows) _
            Then
                Dim offsetModifier As Integer = CInt(LeaveNOutSegmentForSubtaskNumber(0) * m_TestingSetRows)
                Dim cycleRows As Integer = CInt(LeaveNOutSegments * m_TestingSetRows)
                ' When the segments times the testing rows overrun the available rows, and the
                ' shortfall is at least one testing block, segments past lastSegmentToGetExtra
                ' shift by one row less per further segment. Example: 10 segments of 3 testing
                ' rows over 27 available rows are 3 rows short, so lastSegmentToGetExtra is 7.
                ' Segment 9 then shifts 1 row less and segment 10 shifts 2 rows less.
                If cycleRows > m_TotalAvailableRows Then
                    Dim rowsShort As Integer = CInt(cycleRows - m_TotalAvailableRows)
                    Dim lastSegmentToGetExtra As Integer = LeaveNOutSegments - rowsShort
                    If rowsShort >= m_TestingSetRows AndAlso LeaveNOutSegmentForSubtaskNumber(0) > lastSegmentToGetExtra Then
                        offsetModifier -= (LeaveNOutSegmentForSubtaskNumber(0) - lastSegmentToGetExtra - 1)
                    End If
                End If
                rowNumber -= offsetModifier
                ' Wraps negative rows back into 0 to m_TotalAvailableRows - 1. The loop also
                ' handles offsets larger than the available rows.
                Do While (rowNumber < 0)
                    rowNumber += m_TotalAvailableRows
                Loop
            End If
            ' overrideTrainingSetRows narrows or widens only the training range. Rows it leaves
            ' out fall through to the later tests.
            Dim trainingSetRowsToUse As Integer = CInt(m_TrainingSetRows)
            If overrideTrainingSetRows > 0 Then trainingSetRowsToUse = overrideTrainingSetRows
            ' The ranges are half-open, first to first + rows - 1. Training is tested first, so
            ' with an override that overlaps the next block, the overlapping rows count as
            ' training.
            If rowNumber >= m_TrainingSetFirstRow AndAlso _
               rowNumber < m_TrainingSetFirstRow + trainingSetRowsToUse Then
                DataAllocationSetForRow = DataAllocationSetEnum.Training
                allocationSetOffset = rowNumber - m_TrainingSetFirstRow
            ElseIf rowNumber >= m_CrossValidationSetFirstRow AndAlso _
                        rowNumber < m_CrossValidationSetFirstRow + m_CrossValidationSetRows Then
                DataAllocationSetForRow = DataAllocationSetEnum.CrossVal
                allocationSetOffset = rowNumber - m_CrossValidationSetFirstRow
            ElseIf rowNumber >= m_TestingSetFirstRow AndAlso _
                        rowNumber < m_TestingSetFirstRow + m_TestingSetRows Then
                DataAllocationSetForRow = DataAllocationSetEnum.Testing
                allocationSetOffset = rowNumber - m_TestingSetFirstRow
            Else
                ' For SetAside the offset is not a position within a block. It is the row just
                ' after whichever block starts last, which is where the set-aside rows after the
                ' blocks begin.
                DataAllocationSetForRow = DataAllocationSetEnum.SetAside
                If m_TestingSetFirstRow > Math.Max(m_TrainingSetFirstRow, m_CrossValidationSetFirstRow) Then
                    allocationSetOffset = m_TestingSetFirstRow + m_TestingSetRows
                ElseIf m_TrainingSetFirstRow > m_CrossValidationSetFirstRow Then
                    allocationSetOffset = m_TrainingSetFirstRow + m_TrainingSetRows
                Else
                    allocationSetOffset = m_CrossValidationSetFirstRow + m_CrossValidationSetRows
                End If
            End If
        Else
            DataAllocationSetForRow = DataAllocationSetEnum.SetAside
            allocationSetOffset = -1
        End If
        ' Reports a failure only when the offset is negative, which happens only on the failed
        ' routing path.
        GenerateFailMessage(allocationSetOffset > -1, "clsDPDataAllocation.DataAllocationSetForRow")
    End Function
    ''' <summary>
    ''' Training passes are judged on the validation set when there is one, and on the training set
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property DataAllocationSetForTrainingPassSelection() As DataAllocationSetEnum
        Get
            If m_CrossValidationSetPercent > 0 Then
                Return DataAllocationSetEnum.CrossVal
            Else
                Return DataAllocationSetEnum.Training
            End If
        End Get
    End Property
    ''' <summary>
    ''' Standard experiments with more than one pass report "Multi-Pass Training" instead of the
    ''' array label.
    ''' </summary>
    Public ReadOnly Property DataAllocationTypeText As String
        Get
            If m_UsageType = UsageTypeEnum.ExperimentAllocation Then
                If m_AllocationType = AllocationTypeEnum.Standard AndAlso _
                    m_TrainingPassesPerIteration > 1 Then
                    Return "Multi-Pass Training"
                Else
                    Return AllocationTypeEnumStringForExperiment(CInt(m_AllocationType))
                End If
            Else
                Return AllocationTypeEnumStringForProject(CInt(m_AllocationType))
            End If
        End Get
    End Property

    Public Const s_DataSequence As String = "DataSequence"
    Protected m_DataSequence As DataSequenceEnum
    Public ReadOnly Property DataSequence As DataSequenceEnum
        Get
            Return m_DataSequence
        End Get
    End Property
    ''' <summary>
    ''' Changing the order moves the block first rows through UpdateRowCounts. An existing routing
    ''' table is not rebuilt here.
    ''' </summary>
    Public Function SetDataSequence(ByVal value As DataSequenceEnum) As Boolean
        Dim success As Boolean = True

        If m_DataSequence <> value Then
            m_DataSequence = value
            success = UpdateRowCounts()
            m_HasPendingChanges = True
        End If

        Return success
    End Function

    Public ReadOnly Property DataSequenceInfo As String
        Get
            Dim infoString As String = ""

            Select Case m_DataSequence
                Case DataSequenceEnum.Stratified
                    infoString = "Evenly Distribute Desired Values"
                Case DataSequenceEnum.Random
                    infoString = "Randomize Data Order"
                Case Else
                    infoString = "Sequential Data, "
                    If UsageType = UsageTypeEnum.ExperimentAllocation Then
                        Select Case m_DataSequence
                            Case DataSequenceEnum.Train_CrossVal_Test
                                infoString &= "Training on Earliest"
                            Case DataSequenceEnum.CrossVal_Train_Test
                                infoString &= "Validating Earliest"
                            Case DataSequenceEnum.Test_CrossVal_Train
                                infoString &= "Training On Latest"
                            Case DataSequenceEnum.Test_Train_CrossVal
                                infoString &= "Validating Latest"
                        End Select
                    Else
                        ' For projects, the two sequences that put testing last read "Optimizing
                        ' Earliest", and the other two read "Optimizing Latest".
                        If m_DataSequence = DataSequenceEnum.Train_CrossVal_Test OrElse _
                            m_DataSequence = DataSequenceEnum.CrossVal_Train_Test Then
                            infoString &= "Optimizing Earliest"
                        Else
                            infoString &= "Optimizing Latest"
                        End If
                    End If
            End Select

            Return infoString
        End Get
    End Property


    Public Const s_DefaultQuality As String = "DefaultQuality"
    Protected m_DefaultQuality As DefaultQualityEnum
    Public ReadOnly Property DefaultQuality() As DefaultQualityEnum
        Get
            Return m_DefaultQuality
        End Get
    End Property

    ''' <summary>
    ''' Starts with a sequence word, then adds a summary that depends on usage. Project leave-N-out
    ''' replaces the whole text, dropping the sequence word. Project standard wraps it, as in "Set
    ''' Aside Random 25% For Testing". Experiment text lists the training and testing shares but not
    ''' the validation share.
    ''' </summary>
    Public ReadOnly Property Description() As String
        Get
            Dim infoString As String

            If (m_DataSequence = DataSequenceEnum.Stratified) Then
                infoString = "Stratified "
            ElseIf (m_DataSequence = DataSequenceEnum.Random) Then
                infoString = "Random "
            Else
                infoString = "Sequential "
            End If
            If (m_UsageType = UsageTypeEnum.ExperimentAllocation) Then
                infoString &= m_TrainingSetPercent & "% Training, "
                infoString &= m_TestingSetPercent & "% Testing, "
                If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
                    infoString &= "Leave-N-Out"
                Else
                    If (m_TrainingPassesPerIteration = 1) Then
                        infoString &= "1 Pass"
                    Else
                        infoString &= m_TrainingPassesPerIteration & " Passes"
                    End If
                End If
            Else
                If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
                    infoString = "Optimize All, Retrain Leave-N-Out w/ " & LeaveNOutSegments & " Segments"
                Else
                    infoString = "Set Aside " & infoString & m_TestingSetPercent & "% For Testing"
                End If
            End If

            Return infoString
        End Get
    End Property

    ''' <summary>
    ''' row is the position of a block in row order, with 1 the earliest. The Select maps it to
    ''' dataSet, the set in that position: 1 training, 2 validation, 3 testing. Example: in
    ''' CrossVal_Train_Test the first block is validation, so row 1 maps to dataSet 2. Random,
    ''' Stratified and Train_CrossVal_Test keep row equal to dataSet. Legends are chosen by row
    ''' instead, matching the fixed training, validation, testing order of the pie points in
    ''' DisplayAllocationChart.
    ''' </summary>
    Public ReadOnly Property DisplayValue(ByVal valueType As DisplayValueEnum, _
                                          ByVal row As Integer) As String
        Get
            Dim valueText As String = ""
            Dim dataSet As Integer = row
            Select Case m_DataSequence
                Case DataSequenceEnum.CrossVal_Train_Test
                    Select Case row
                        Case 1 ' Train
                            dataSet = 2
                        Case 2 ' CV
                            dataSet = 1
                        Case 3 ' test
                            dataSet = 3
                    End Select
                Case DataSequenceEnum.Test_CrossVal_Train
                    Select Case row
                        Case 1 ' Train
                            dataSet = 3
                        Case 2 ' CV
                            dataSet = 2
                        Case 3 ' test
                            dataSet = 1
                    End Select
                Case DataSequenceEnum.Test_Train_CrossVal
                    Select Case row
                        Case 1
                            dataSet = 3
                        Case 2
                            dataSet = 1
                        Case 3
                            dataSet = 2
                    End Select
            End Select
            ' Standard project allocations show only two parts: dataSet 2 under "Optimize:" with
            ' the training figures, and dataSet 3 under "Evaluation:" with the testing figures.
            ' dataSet 1 gives an empty string. Row counts in this branch are shown even before
            ' SetTotalRows, as 0 rows.
            If m_UsageType = UsageTypeEnum.ProjectAllocation AndAlso _
                m_AllocationType = AllocationTypeEnum.Standard Then
                Select Case valueType
                    Case DisplayValueEnum.ChartLegend
                        Select Case row
                            Case 1
                                valueText = "Optimize"
                            Case 3
                                valueText = "Evaluate"
                        End Select
                    Case DisplayValueEnum.Label
                        Select Case dataSet
                            Case 2
                                valueText = "Optimize:"
                            Case 3
                                valueText = "Evaluation:"
                        End Select
                    Case DisplayValueEnum.Percentage
                        Select Case dataSet
                            Case 2
                                valueText = TrainingSetPercent & "%"
                            Case 3
                                valueText = TestingSetPercent & "%"
                        End Select
                    Case DisplayValueEnum.RowCount
                        Select Case dataSet
                            Case 2
                                valueText = TrainingSetRows & " rows"
                            Case 3
                                valueText = TestingSetRows & " rows"
                        End Select
                End Select
            Else
                Select Case valueType
                    Case DisplayValueEnum.ChartLegend
                        Select Case row
                            Case 1
                                valueText = "Train"
                            Case 2
                                ' The validation legend stays empty when there is no validation
                                ' share, so the zero slice carries no label.
                                If Me.CrossValidationSetPercent > 0 Then
                                    valueText = "Val"
                                End If
                            Case 3
                                valueText = "Eval"
                        End Select
                    Case DisplayValueEnum.Label
                        Select Case dataSet
                            Case 1
                                valueText = "Training:"
                            Case 2
                                valueText = "Validation:"
                            Case 3
                                valueText = "Evaluation:"
                        End Select
                    Case DisplayValueEnum.Percentage
                        Select Case dataSet
                            Case 1
                                valueText = TrainingSetPercent & "%"
                            Case 2
                                valueText = CrossValidationSetPercent & "%"
                            Case 3
                                valueText = TestingSetPercent & "%"
                        End Select
                    Case DisplayValueEnum.RowCount
                        ' Row counts appear only once SetTotalRows has set a positive total.
                        If (m_TotalRows > 0) Then
                            Select Case dataSet
                                Case 1
                                    valueText = TrainingSetRows & " rows"
                                Case 2
                                    valueText = CrossValidationSetRows & " rows"
                                Case 3
                                    valueText = TestingSetRows & " rows"
                            End Select
                        End If
                End Select
            End If

            Return valueText
        End Get
    End Property

    ''' <summary>
    ''' Returns the start of a set's block, in target rows. SetAside returns SetAsideSetFirstRow
    ''' only when rows lie outside the available window, and 0 otherwise. All and any other value
    ''' return 0, the start of the whole table.
    ''' </summary>
    Public ReadOnly Property FirstRow(Optional ByVal dataAllocationSet As DataAllocationSetEnum = _
                                      DataAllocationSetEnum.All) As Long
        Get
            Select Case dataAllocationSet
                Case DataAllocationSetEnum.Training
                    Return m_TrainingSetFirstRow
                Case DataAllocationSetEnum.CrossVal
                    Return m_CrossValidationSetFirstRow
                Case DataAllocationSetEnum.Testing
                    Return m_TestingSetFirstRow
                Case DataAllocationSetEnum.SetAside
                    If SetAsideSetRows > 0 Then
                        Return SetAsideSetFirstRow
                    Else
                        Return 0
                    End If
                Case DataAllocationSetEnum.TrainingAndCrossVal
                    Return m_TrainingSetFirstRow
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    Protected m_HasPendingChanges As Boolean
    Public ReadOnly Property HasPendingChanges() As Boolean
        Get
            Return m_HasPendingChanges
        End Get
    End Property

    ''' <summary>
    ''' Every sequence except Random and Stratified keeps rows in their stored order and uses no
    ''' routing table.
    ''' </summary>
    Public ReadOnly Property IsSequential As Boolean
        Get
            Return m_DataSequence <> DataSequenceEnum.Random AndAlso _
                    m_DataSequence <> DataSequenceEnum.Stratified
        End Get
    End Property

    Public Const s_IsSystemAllocation As String = "IsSystemAllocation"
    Protected m_IsSystemAllocation As Boolean
    Public ReadOnly Property IsSystemAllocation() As Boolean
        Get
            Return m_IsSystemAllocation
        End Get
    End Property

    ''' <summary>
    ''' Returns the inclusive last row, first + count - 1; for example, testing from 90 with 10 rows
    ''' ends at 99. An empty set falls back to the whole table, 0 to TotalRows - 1, rather than
    ''' giving an empty range.
    ''' </summary>
    Public ReadOnly Property LastRow(Optional ByVal dataAllocationSet As DataAllocationSetEnum = _
                                     DataAllocationSetEnum.All) As Long
        Get
            Dim startingRow As Long = FirstRow(dataAllocationSet)
            Dim rowCount As Long = NumberOfRows(dataAllocationSet)
            If rowCount = 0 Then
                startingRow = 0
                rowCount = NumberOfRows(DataAllocationSetEnum.All)
            End If
            Return startingRow + rowCount - 1
        End Get
    End Property
    ''' <summary>
    ''' Maps a subtask to its leave-N-out segment, with subtasks grouped by pass count: with 3
    ''' passes, subtasks 1-3 give segment 1 and 4-6 give segment 2. A result of 0 means no rotation,
    ''' which is what standard allocations get, and what any allocation gets when no subtask is set.
    ''' </summary>
    Public ReadOnly Property LeaveNOutSegmentForSubtaskNumber(Optional ByVal overrideSubtaskNumber As Integer = 0) As Integer
        Get
            If (overrideSubtaskNumber = 0) Then
                overrideSubtaskNumber = m_SubtaskNumber
            End If
            If (m_AllocationType = AllocationTypeEnum.LeaveNOut) AndAlso (overrideSubtaskNumber > 0) Then
                Return CInt(Math.Ceiling(overrideSubtaskNumber / m_TrainingPassesPerIteration))
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' The segment count is 100 divided by the testing share, rounded up: 10% gives 10 segments and
    ''' 30% gives 4 (3.33 rounded up). A testing share of 0, which SetSubtaskNumber sets for the
    ''' final subtasks, gives 1.
    ''' </summary>
    Public ReadOnly Property LeaveNOutSegments() As Integer
        Get
            If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
                If (m_TestingSetPercent <= 0) Then
                    Return 1
                End If

                Return CInt(Math.Ceiling(100 / m_TestingSetPercent))
            Else
                Return 1
            End If
        End Get
    End Property
    ''' <summary>
    ''' Accepts 2 to 100 segments and stores them as a testing share of 100 / value; for example, 4
    ''' segments give 25%. SetTestingSetPercent then rebalances validation and training and updates
    ''' the row counts.
    ''' </summary>
    Public Function SetLeaveNOutSegments(ByVal value As Integer) As Boolean
        Dim success As Boolean = True

        If (value < 2) OrElse (value > 100) Then
            success = False
        ElseIf LeaveNOutSegments <> value Then
            success = SetTestingSetPercent(100 / value)
        End If

        Return success
    End Function

    Public Const s_Name As String = "Name"
    Protected m_Name As String
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property
    Public Function SetName(ByVal value As String) As Boolean
        Dim success As Boolean = True

        If m_Name <> value Then
            m_Name = value
            m_HasPendingChanges = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' Either rotation or multiple passes needs more than one subtask.
    ''' </summary>
    Public Function NeedMultipleTaskPasses() As Boolean
        If (m_AllocationType = AllocationTypeEnum.LeaveNOut) OrElse _
            (m_TrainingPassesPerIteration > 1) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Leave-N-out needs one subtask per segment per pass. It needs one more segment's worth when
    ''' the allocation is a project, or when some rows lie outside the available window. Example: 10
    ''' segments, 2 passes and project usage give 2 × 11 = 22. Subtasks beyond passes × segments are
    ''' the ones SetSubtaskNumber runs without a testing block.
    ''' </summary>
    Public ReadOnly Property NumberOfFirstPassSubtasksNeeded As Integer
        Get
            If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
                Dim segments As Integer = LeaveNOutSegments
                If UsageType = UsageTypeEnum.ProjectAllocation OrElse m_TotalAvailableRows < m_TotalRows Then segments += 1

                Return CInt(m_TrainingPassesPerIteration * segments)
            ElseIf m_TrainingPassesPerIteration > 0 Then
                Return CInt(m_TrainingPassesPerIteration)
            End If
            Return 1
        End Get
    End Property
    ''' <summary>
    ''' SetAside is the remainder after the three blocks. It counts both the rows outside the
    ''' available window and the rows left over when the percentages add up to less than 100;
    ''' SetAsideSetRows counts only the former.
    ''' </summary>
    Public ReadOnly Property NumberOfRows(ByVal dataAllocationSetSelection As DataAllocationSetEnum) As Long
        Get
            Select Case dataAllocationSetSelection
                Case DataAllocationSetEnum.Training
                    Return m_TrainingSetRows
                Case DataAllocationSetEnum.CrossVal
                    Return m_CrossValidationSetRows
                Case DataAllocationSetEnum.Testing
                    Return m_TestingSetRows
                Case DataAllocationSetEnum.SetAside
                    Return m_TotalRows - _
                           (m_TrainingSetRows + _
                            m_CrossValidationSetRows + _
                            m_TestingSetRows)
                Case DataAllocationSetEnum.TrainingAndCrossVal
                    Return m_TrainingSetRows + _
                            m_CrossValidationSetRows
                Case Else
                    Return m_TotalRows
            End Select
        End Get
    End Property
    Public Const s_RandomizationSeed As String = "RandomizationSeed"
    Protected m_RandomizationSeed As Long
    Public ReadOnly Property RandomizationSeed As Long
        Get
            Return m_RandomizationSeed
        End Get
    End Property
    ''' <summary>
    ''' The seed affects only GenerateShuffleTable, so no row counts change.
    ''' </summary>
    Public Function SetRandomizationSeed(ByVal value As Long) As Boolean
        Dim success As Boolean = True

        If m_RandomizationSeed <> value Then
            m_RandomizationSeed = value
            m_HasPendingChanges = True
        End If

        Return success
    End Function

    ''' <summary>
    ''' For leave-N-out, the result is the index of the testing-sized block holding the row (row 23
    ''' with 10 testing rows gives 2). Otherwise it is the set number from DataAllocationSetForRow.
    ''' </summary>
    Public Function SegmentForRow(ByVal rowNumber As Long, _
                                  Optional ByVal overrideRoutingTable As Boolean = False, _
                                  Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
            If (m_TestingSetRows > 0) Then
                Return CInt(rowNumber \ m_TestingSetRows)
            Else
                Return 0
            End If
        End If

        ' Standard allocations return the set number itself: Training 0, CrossVal 1, Testing 2,
        ' SetAside 3. The row argument is taken as a target row when overrideRoutingTable is True.
        Return DataAllocationSetForRow(rowNumber, overrideRoutingTable:=overrideRoutingTable, connection:=connection)
    End Function

    Public ReadOnly Property SubtaskNumber() As Long
        Get
            Return m_SubtaskNumber
        End Get
    End Property
    ' must be called AFTER TrainingPassesPerIteration and leaveNOutSegments set
    Public Function SetSubtaskNumber(ByVal value As Long) As Boolean
        Dim success As Boolean = True

        ' Stores the subtask that DataAllocationSetForRow and LeaveNOutSegmentForSubtaskNumber
        ' rotate by.
        m_SubtaskNumber = CInt(value)
        If m_AllocationType = AllocationTypeEnum.LeaveNOut Then
            Dim segmentEndTask = CInt(m_TrainingPassesPerIteration * LeaveNOutSegments)
            ' Subtasks past passes × segments, the extra ones NumberOfFirstPassSubtasksNeeded
            ' counts, run without a testing block. The testing share moves into the block that
            ' sits next to testing in the row order: training for CrossVal_Train_Test and
            ' Test_Train_CrossVal, validation otherwise, or training when there is no validation.
            ' Example: 2 passes, 10 segments and 70/20/10 in the default order turn subtask 21
            ' into 70/30/0.
            If (m_SubtaskNumber > segmentEndTask) Then
                If m_DataSequence = DataSequenceEnum.CrossVal_Train_Test OrElse _
                    m_DataSequence = DataSequenceEnum.Test_Train_CrossVal OrElse _
                    m_CrossValidationSetPercent = 0 Then
                    m_TrainingSetPercent += m_TestingSetPercent
                Else
                    m_CrossValidationSetPercent += m_TestingSetPercent
                End If
                ' Row counts are not recomputed here, and the changed percentages stay on this
                ' object. LeaveNOutSegments reads the zero share as 1 segment from then on.
                m_TestingSetPercent = 0
            End If
        End If

        Return success
    End Function


    Public ReadOnly Property TestingSetFirstRow() As Long
        Get
            Return m_TestingSetFirstRow
        End Get
    End Property

    Public Const s_TestingSetPercent As String = "TestingSetPercent"
    Protected m_TestingSetPercent As Double
    Public ReadOnly Property TestingSetPercent() As Double
        Get
            Return m_TestingSetPercent
        End Get
    End Property
    ''' <summary>
    ''' Accepts 1 to 99 and gives validation the remainder. If that would go negative, validation
    ''' becomes 0 and training takes 100 - testing. Example: 70/20/10 set to 40 gives validation
    ''' -10, so the result is 60/0/40.
    ''' </summary>
    Public Function SetTestingSetPercent(ByVal value As Double) As Boolean
        Dim success As Boolean = True

        If value < 1 OrElse value > 99 Then
            success = False
        ElseIf m_TestingSetPercent <> value Then
            m_TestingSetPercent = value

            m_CrossValidationSetPercent = 100 - (m_TrainingSetPercent + m_TestingSetPercent)
            If (m_CrossValidationSetPercent < 0) Then
                m_CrossValidationSetPercent = 0
                m_TrainingSetPercent = 100 - m_TestingSetPercent
            End If

            success = UpdateRowCounts()
            m_HasPendingChanges = True
        End If

        Return success
    End Function


    Public ReadOnly Property TestingSetRows() As Long
        Get
            Return m_TestingSetRows
        End Get
    End Property

    Public ReadOnly Property TotalAvailableRows() As Long
        Get
            Return m_TotalAvailableRows
        End Get
    End Property

    Public ReadOnly Property TotalRows() As Long
        Get
            Return m_TotalRows
        End Get
    End Property

    ''' <summary>
    ''' Returns the pass number within the subtask's segment, as text. Example: leave-N-out with 3
    ''' passes puts subtask 5 in segment 2, so the pass is 5 - (2 - 1) × 3 = 2. Standard multi-pass
    ''' allocations use the subtask number itself, and a single pass always gives "1".
    ''' </summary>
    Public ReadOnly Property TrainingPassForSubtaskNumber(Optional ByVal overrideSubtaskNumber As Integer = 0) As String
        Get
            Dim trainingPass As String = "1"
            If (overrideSubtaskNumber = 0) Then
                overrideSubtaskNumber = m_SubtaskNumber
            End If
            If (m_TrainingPassesPerIteration > 1) Then
                If (m_AllocationType = AllocationTypeEnum.LeaveNOut) Then
                    trainingPass = CStr(overrideSubtaskNumber - ((LeaveNOutSegmentForSubtaskNumber(overrideSubtaskNumber) - 1) * m_TrainingPassesPerIteration))
                Else
                    trainingPass = CStr(overrideSubtaskNumber)
                End If
            End If

            Return trainingPass
        End Get
    End Property

    Public Const s_TrainingPassesPerIteration As String = "TrainingPassesPerIteration"
    Protected m_TrainingPassesPerIteration As Long
    Public ReadOnly Property TrainingPassesPerIteration() As Long
        Get
            Return m_TrainingPassesPerIteration
        End Get
    End Property
    ''' <summary>
    ''' No range check or row update happens here. LeaveNOutSegmentForSubtaskNumber divides by this
    ''' value, and NumberOfFirstPassSubtasksNeeded scales with it.
    ''' </summary>
    Public Function SetTrainingPassesPerIteration(ByVal value As Long) As Boolean
        Dim success As Boolean = True

        If m_TrainingPassesPerIteration <> value Then
            m_TrainingPassesPerIteration = value
            m_HasPendingChanges = True
        End If

        Return success
    End Function

    Public Const s_TrainingSetPercent As String = "TrainingSetPercent"
    Protected m_TrainingSetPercent As Double
    Public ReadOnly Property TrainingSetPercent() As Double
        Get
            Return m_TrainingSetPercent
        End Get
    End Property
    ''' <summary>
    ''' Accepts 1 to 99. Without a validation share, testing takes the remainder. With one,
    ''' validation takes it, and if that goes negative, validation becomes 0 and testing takes the
    ''' rest. Example: 60/20/20 set to 90 gives validation -10, so the result is 90/0/10.
    ''' </summary>
    Public Function SetTrainingSetPercent(ByVal value As Double) As Boolean
        Dim success As Boolean = True

        If value < 1 OrElse value > 99 Then
            success = False
        ElseIf m_TrainingSetPercent <> value Then
            m_TrainingSetPercent = value

            If (m_CrossValidationSetPercent = 0) Then
                m_TestingSetPercent = 100 - m_TrainingSetPercent
            Else
                m_CrossValidationSetPercent = 100 - (m_TrainingSetPercent + m_TestingSetPercent)
                If (m_CrossValidationSetPercent < 0) Then
                    m_CrossValidationSetPercent = 0
                    m_TestingSetPercent = 100 - m_TrainingSetPercent
                End If
            End If

            success = UpdateRowCounts()
            m_HasPendingChanges = True
        End If

        Return success
    End Function

    Public ReadOnly Property TrainingSetFirstRow() As Long
        Get
            Return m_TrainingSetFirstRow
        End Get
    End Property


    Public ReadOnly Property TrainingSetRows() As Long
        Get
            Return m_TrainingSetRows
        End Get
    End Property

    Public Const s_UsageType As String = "UsageType"
    Protected m_UsageType As UsageTypeEnum
    Public ReadOnly Property UsageType() As UsageTypeEnum
        Get
            Return m_UsageType
        End Get
    End Property
    ''' <summary>
    ''' Applies the same coupling as SetAllocationType but keyed on usage. Only a standard project
    ''' drops validation; any other pairing with no validation share gets half of testing. Example:
    ''' an experiment at 75/0/25 becomes 75/12.5/12.5.
    ''' </summary>
    Public Function SetUsageType(ByVal value As UsageTypeEnum) As Boolean
        Dim success As Boolean = True

        If (m_UsageType <> value) Then
            m_UsageType = value

            If (m_UsageType = UsageTypeEnum.ProjectAllocation) AndAlso _
               (m_AllocationType = AllocationTypeEnum.Standard) Then
                If (m_CrossValidationSetPercent > 0) Then
                    SetCrossValidationSetPercent(0)
                End If
            Else
                If (m_CrossValidationSetPercent = 0) Then
                    SetCrossValidationSetPercent(m_TestingSetPercent / 2)
                End If
            End If

            m_HasPendingChanges = True
        End If

        Return success
    End Function

    Public ReadOnly Property UserCanEdit() As Boolean
        Get
            Return Not m_IsSystemAllocation
        End Get
    End Property
    ''' <summary>
    ''' Draws either one stacked bar per leave-N-out segment or a three-slice pie, and hides the
    ''' other chart. Returns False when neither applies (no pie chart, and no leave-N-out bar
    ''' chart), or when anything throws, such as a bar chart with fewer than six series.
    ''' </summary>
    Public Function DisplayAllocationChart(ByRef chtSegmentationPieChart As System.Windows.Forms.DataVisualization.Charting.Chart, _
                                           ByRef chtLeaveNOutBarChart As System.Windows.Forms.DataVisualization.Charting.Chart) As Boolean
        Dim success As Boolean = True

        Try
            If (Me.AllocationType = AllocationTypeEnum.LeaveNOut) AndAlso _
                (chtLeaveNOutBarChart IsNot Nothing) Then

                If (chtSegmentationPieChart IsNot Nothing) Then
                    chtSegmentationPieChart.Visible = False
                End If
                chtLeaveNOutBarChart.Visible = True

                ' Series 0 to 2 take the part of the training, validation and testing blocks that
                ' lies past 100 after rotation, or the whole block on an unrotated bar. Series 3
                ' to 5 take the part below 100.
                For series = 0 To 5
                    chtLeaveNOutBarChart.Series(series).Points.Clear()
                Next

                Dim segmentIndex As Integer = 0
                Dim chartBase As Double = 0

                Dim chartTopT = Me.TrainingSetPercent
                Dim chartTopC = chartTopT + Me.CrossValidationSetPercent
                Dim chartTopE = chartTopC + Me.TestingSetPercent
                ' Advances the layout by the testing share for each segment but the first,
                ' wrapping by 100 once the top reaches 200. The first bar therefore shows the most
                ' rotated layout, and the bars step back to the unrotated one. Example: 70/20/10
                ' with 10 segments ends at base 90 and tops 160, 180 and 190.
                For segmentCount = 1 To Me.LeaveNOutSegments - 1
                    chartBase += Me.TestingSetPercent
                    chartTopT += Me.TestingSetPercent
                    chartTopC += Me.TestingSetPercent
                    chartTopE += Me.TestingSetPercent
                    If (chartTopE >= 200) Then
                        chartBase -= 100
                        chartTopT -= 100
                        chartTopC -= 100
                        chartTopE -= 100
                    End If
                Next

                For segmentCount = 1 To Me.LeaveNOutSegments
                    ' A block straddling 100 is split between the two series groups. Continuing
                    ' the example, the first bar gets 60 of training past 100 and 10 below it,
                    ' then validation 20 and testing 10, totalling 100.
                    If (chartBase < 100) AndAlso (chartTopT > 100) Then
                        chtLeaveNOutBarChart.Series(0).Points.AddY(chartTopT - 100)
                        chtLeaveNOutBarChart.Series(3).Points.AddY(100 - chartBase)
                    ElseIf chartBase = 0 Then
                        chtLeaveNOutBarChart.Series(0).Points.AddY(Me.TrainingSetPercent)
                        chtLeaveNOutBarChart.Series(3).Points.AddY(0)
                    Else
                        chtLeaveNOutBarChart.Series(0).Points.AddY(0)
                        chtLeaveNOutBarChart.Series(3).Points.AddY(Me.TrainingSetPercent)
                    End If

                    ' Validation is split the same way when it straddles 100. Otherwise it goes
                    ' wholly to series 1 on an unrotated bar or when its top is past 100, and to
                    ' series 4 when not.
                    If (chartTopT < 100) AndAlso (chartTopC > 100) Then
                        chtLeaveNOutBarChart.Series(1).Points.AddY(chartTopC - 100)
                        chtLeaveNOutBarChart.Series(4).Points.AddY(100 - chartTopT)
                    ElseIf chartBase = 0 OrElse chartTopC > 100 Then
                        chtLeaveNOutBarChart.Series(1).Points.AddY(Me.CrossValidationSetPercent)
                        chtLeaveNOutBarChart.Series(4).Points.AddY(0)
                    Else
                        chtLeaveNOutBarChart.Series(1).Points.AddY(0)
                        chtLeaveNOutBarChart.Series(4).Points.AddY(Me.CrossValidationSetPercent)
                    End If

                    ' Testing is split when it straddles 100, and otherwise goes wholly to series
                    ' 2.
                    If (chartTopC < 100) AndAlso (chartTopE > 100) Then
                        chtLeaveNOutBarChart.Series(2).Points.AddY(chartTopE - 100)
                        chtLeaveNOutBarChart.Series(5).Points.AddY(100 - chartTopC)
                    Else
                        chtLeaveNOutBarChart.Series(2).Points.AddY(Me.TestingSetPercent)
                        chtLeaveNOutBarChart.Series(5).Points.AddY(0)
                    End If

                    ' Steps back one testing share per bar, wrapping by 100 when the base goes
                    ' negative. The last bar in the example has base 0 and shows 70/20/10
                    ' unrotated.
                    chartBase -= Me.TestingSetPercent
                    chartTopT -= Me.TestingSetPercent
                    chartTopC -= Me.TestingSetPercent
                    chartTopE -= Me.TestingSetPercent
                    If (chartBase < 0) Then
                        chartBase += 100
                        chartTopT += 100
                        chartTopC += 100
                        chartTopE += 100
                    End If
                Next
            ElseIf (chtSegmentationPieChart IsNot Nothing) Then
                If (chtLeaveNOutBarChart IsNot Nothing) Then
                    chtLeaveNOutBarChart.Visible = False
                End If
                chtSegmentationPieChart.Visible = True

                ' Slices go in the fixed order training, validation, testing, with legends taken
                ' from DisplayValue rows 1 to 3.
                chtSegmentationPieChart.Series(0).Points.Clear()
                chtSegmentationPieChart.Series(0).Points.AddXY(Me.DisplayValue(DisplayValueEnum.ChartLegend, 1), _
                                                               Me.TrainingSetPercent)
                chtSegmentationPieChart.Series(0).Points.AddXY(Me.DisplayValue(DisplayValueEnum.ChartLegend, 2), _
                                                               Me.CrossValidationSetPercent)
                chtSegmentationPieChart.Series(0).Points.AddXY(Me.DisplayValue(DisplayValueEnum.ChartLegend, 3), _
                                                               Me.TestingSetPercent)
            Else
                success = False
            End If

        Catch excep As Exception
            ' Any exception, such as a missing series, turns into a False result.
            success = False
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Builds and stores the source-to-target row mapping for a non-sequential project or
    ''' experiment. With projectID 0 or sequential data it does nothing and returns True. Order
    ''' matters: SetTotalRows lays out the blocks first, because both the shuffle and the per-row
    ''' segments read that layout.
    ''' </summary>
    Public Function GenerateRoutingTable(ByVal projectID As Integer, ByVal experimentID As Integer, _
                                         ByVal projectDataTable As clsDPProjectDataTable, _
                                         Optional ByVal overrideNumberOfAvailableRows As Long = 0, _
                                         Optional ByVal overrideFirstRow As Long = 0, _
                                         Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                         Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
        Dim success As Boolean = True
        Dim failMessage As String = ""
        ' Availability defaults to all project rows. overrideFirstRow becomes the first available
        ' row through SetTotalRows.
        Dim projectTotalRows As Long = projectDataTable.TotalRows(connection)
        Dim availableRows As Long
        If overrideNumberOfAvailableRows = 0 Then
            availableRows = projectTotalRows
        Else
            availableRows = overrideNumberOfAvailableRows
        End If
        If projectID <> 0 AndAlso Not IsSequential Then
            If Not SetTotalRows(projectTotalRows, availableRows, overrideFirstRow) Then
                success = False
                failMessage = "SetTotalRows failed."
            ElseIf Not SetRoutingTableInformation(projectID, experimentID) Then
                success = False
                failMessage = "Could not set routing table information."
            Else
                Dim shuffleArray() As Integer
                ' Stratified shuffles need a desired class per row from the project table; other
                ' sequences shuffle randomly.
                If DataSequence = DataSequenceEnum.Stratified Then
                    Dim rowClassArray() As Integer = projectDataTable.GetRowDesiredClassArray(threadController, connection, success)
                    If success AndAlso rowClassArray IsNot Nothing Then
                        shuffleArray = GenerateShuffleTable(rowClassArray, success)
                        If Not success Then
                            failMessage = "GenerateShuffleTable(rowClassArray) failed."
                        End If
                    Else
                        shuffleArray = Nothing
                        failMessage = "GetRowDesiredClassArray failed."
                    End If
                Else
                    shuffleArray = GenerateShuffleTable(success:=success)
                    If Not success Then
                        failMessage = "GenerateShuffleTable() failed."
                    End If
                End If

                If success Then
                    ' segmentArray(i) is the segment of the target row that source row i moves to.
                    ' SegmentForRow gets overrideRoutingTable True because the shuffled value is
                    ' already a target row.
                    Dim segmentArray(shuffleArray.Count - 1) As Integer
                    For rowIndex = 0 To shuffleArray.Count - 1
                        segmentArray(rowIndex) = SegmentForRow(shuffleArray(rowIndex), True, connection)
                    Next

                    If success Then
                        ' Loading with failOnUnexpectedState False returns True when no table
                        ' exists yet and leaves m_RoutingTable Nothing. That case selects creating
                        ' a new table over rewriting the existing one.
                        If Storage_LoadRoutingTable(connection, False) Then
                            If m_RoutingTable Is Nothing Then
                                m_RoutingTable = New clsDPProjectDataTable(projectID, experimentID, shuffleArray, segmentArray, threadController, connection)
                                ' An invalid new table is deleted and the reference dropped, so a
                                ' later call starts over.
                                If Not m_RoutingTable.IsValid Then
                                    success = False
                                    failMessage = "Routing table create failed."
                                    m_RoutingTable.Storage_Delete("", connection, Nothing)
                                    m_RoutingTable = Nothing
                                End If
                            Else
                                If Not m_RoutingTable.Storage_Write_RoutingTable(shuffleArray, segmentArray, threadController, connection) Then
                                    success = False
                                    failMessage = "Storage_Write_RoutingTable failed."
                                End If
                            End If
                            If success Then
                                ' The written rows are loaded into memory so that the Memory_
                                ' lookups behind DataAllocationSetForRow can read them.
                                If Not m_RoutingTable.LoadIntoMemory(connection) Then
                                    success = False
                                    failMessage = "LoadIntoMemory failed."
                                End If
                            End If
                        Else
                            success = False
                        End If
                    End If
                End If
            End If
        End If
        ' The failure message is also skipped when threadController.StopRequested(False) returns True.
        GenerateFailMessage(success OrElse (threadController IsNot Nothing AndAlso _
                            threadController.StopRequested(False)), System.Reflection.MethodBase.GetCurrentMethod, failMessage)
        Return success
    End Function

    ''' <summary>
    ''' Returns an array with one entry per table row, giving the target row for each source row; on
    ''' failure it returns an empty array. Only rows in the available window are shuffled.
    ''' Stratified runs give each class's rows proportional places in every block, and other runs
    ''' shuffle the window randomly. failMessage names the current stage, so an exception message
    ''' says where it happened.
    ''' </summary>
    Private Function GenerateShuffleTable(Optional ByVal rowClassAssignment() As Integer = Nothing, _
                                          Optional ByRef success As Boolean = True) As Integer()
        success = True
        Dim outputFail As String = ""
        Dim outputArray(0) As Integer
        Dim failMessage As String = ""
        Dim stratData As Dictionary(Of Integer, StratificationClass)
        Dim stratClassNo As Integer
        Dim stratClass As StratificationClass
        Dim stratSegments As List(Of StratificationSegment)
        Dim stratSegmentForRow As Integer
        Dim stratClassForRow As Integer

        Try
            If (m_TotalRows > 0) Then
                failMessage = "Resize outputArray"
                ' Elements start at 0. The stratified path fills every entry, while the random
                ' path fills only the window.
                ReDim Preserve outputArray(m_TotalRows - 1)

                If (Me.DataSequence = DataSequenceEnum.Stratified) Then
                    If rowClassAssignment Is Nothing Then
                        success = False
                        outputFail = "RowClassAssignment not defined for stratified."
                        Exit Try
                    ElseIf rowClassAssignment.Count <> m_TotalRows Then
                        success = False
                        outputFail = "Number of rows does not match: Assigned=" & rowClassAssignment.Count & ", " & _
                                     "Total=" & m_TotalRows
                        Exit Try
                    ElseIf m_FirstAvailableRow + m_TotalAvailableRows - 1 >= m_TotalRows Then
                        success = False
                        outputFail = "Row counts do not match: First=" & m_FirstAvailableRow & ", Available=" & _
                                      m_TotalAvailableRows & ", Total=" & m_TotalRows
                        Exit Try
                    End If
                    failMessage = "Count stratification classes"
                    stratData = New Dictionary(Of Integer, StratificationClass)
                    ' Counts rows per desired class value over the window. A new class starts at 1
                    ' through its constructor, so only repeated values call IncrementCount.
                    For row = m_FirstAvailableRow To m_FirstAvailableRow + m_TotalAvailableRows - 1
                        stratClassNo = rowClassAssignment(row)
                        If (stratData.ContainsKey(stratClassNo)) Then
                            stratData(stratClassNo).IncrementCount()
                        Else
                            stratData.Add(stratClassNo, New StratificationClass)
                        End If
                    Next

                    ' The segments' desired counts must add up to at least the available rows,
                    ' because each window row needs a slot. If they add up to less, the leftover
                    ' loop in InitializeSegmentCountArray runs out of room and the shuffle fails.
                    stratSegments = New List(Of StratificationSegment)
                    ' Leave-N-out uses one segment per rotation. Each segment is the size of the
                    ' testing block and they are laid end to end from the first available row. The
                    ' last one is trimmed so the counts never exceed the available rows and the
                    ' fractions never exceed 1.
                    If (Me.AllocationType = AllocationTypeEnum.LeaveNOut) Then
                        failMessage = "Set up stratification - leave-N-out"
                        ' desiredRowMatch tracks the start of each block, and pctMatch tracks the
                        ' share used so far.
                        Dim desiredRowMatch As Integer = CInt(m_FirstAvailableRow)
                        Dim pctMatch As Double = 0
                        For segment = 0 To Me.LeaveNOutSegments - 1
                            Dim desiredSegmentCount As Integer = CInt(m_TestingSetRows)
                            Dim segmentPct As Double = m_TestingSetPercent / 100
                            If (desiredRowMatch + desiredSegmentCount > m_FirstAvailableRow + m_TotalAvailableRows) Then
                                desiredSegmentCount = CInt(m_FirstAvailableRow + m_TotalAvailableRows - desiredRowMatch)
                            End If
                            If (pctMatch + segmentPct) > 1 Then
                                segmentPct = 1 - pctMatch
                            End If
                            stratSegments.Add(New StratificationSegment(desiredSegmentCount, segmentPct, _
                                                        m_RandomizationSeed, desiredRowMatch))
                            desiredRowMatch += desiredSegmentCount
                            pctMatch += segmentPct
                        Next
                    Else
                        ' The standard split uses three segments, for training, validation and
                        ' testing, at consecutive offsets from the first available row in target space.
                        failMessage = "Set up stratification - normal"
                        ' The offsets are the first rows from UpdateRowCounts, which for
                        ' Stratified follow the training, validation, testing order.
                        stratSegments.Add(New StratificationSegment(CInt(m_TrainingSetRows), _
                                                                    m_TrainingSetPercent / 100, _
                                                                    m_RandomizationSeed, _
                                                                    m_TrainingSetFirstRow))
                        stratSegments.Add(New StratificationSegment(CInt(m_CrossValidationSetRows), _
                                                                    m_CrossValidationSetPercent / 100, _
                                                                    m_RandomizationSeed, _
                                                                    m_CrossValidationSetFirstRow))
                        stratSegments.Add(New StratificationSegment(CInt(m_TestingSetRows), _
                                                                    m_TestingSetPercent / 100, _
                                                                    m_RandomizationSeed, _
                                                                    m_TestingSetFirstRow))
                    End If

                    failMessage = "Shuffle stratification"
                    stratClassForRow = 0
                    ' Classes are initialized in the dictionary's enumeration order. Because the
                    ' segment tallies are shared, earlier classes claim room first. The last
                    ' argument is True for the final class.
                    For Each stratClass In stratData.Values
                        stratClassForRow += 1
                        If (Not stratClass.Initialize(m_RandomizationSeed, stratSegments, _
                                                      stratClassForRow = stratData.Values.Count)) Then
                            success = False
                            outputFail = "StratificationClass.Initialize failed."
                            Exit For
                        End If
                    Next

                    If (success) Then
                        failMessage = "Determine target of each row"
                        ' Each available source row takes the next segment its class hands out,
                        ' then the next free position in that segment's block. Rows outside the
                        ' window map to themselves.
                        For sourceRow = 0 To m_TotalRows - 1
                            If (sourceRow >= m_FirstAvailableRow) AndAlso _
                                (sourceRow <= m_FirstAvailableRow + m_TotalAvailableRows - 1) Then
                                stratClassNo = rowClassAssignment(sourceRow)
                                stratSegmentForRow = stratData(stratClassNo).NextSegmentForClass()
                                outputArray(sourceRow) = stratSegments(stratSegmentForRow).NextRowForSegment()
                            Else
                                outputArray(sourceRow) = sourceRow
                            End If
                        Next
                    End If
                Else ' not stratified
                    failMessage = "Shuffle randomly"
                    ' Runs an inside-out shuffle over the window only, with every index shifted by
                    ' m_FirstAvailableRow, so targets stay inside the window. Example: a window of
                    ' 2 rows starting at 5 yields either {5, 6} or {6, 5} at positions 5 and 6.
                    Dim randomGenerator As New System.Random(CInt(m_RandomizationSeed))
                    For index = 0 To m_TotalAvailableRows - 1
                        Dim randomRead As Integer = randomGenerator.Next(index + 1)
                        ' The bounds check turns a window that runs past the array into a reported
                        ' failure that names both indices.
                        If (index + m_FirstAvailableRow < outputArray.Count) AndAlso (randomRead + m_FirstAvailableRow < outputArray.Count) Then
                            outputArray(index + m_FirstAvailableRow) = outputArray(randomRead + m_FirstAvailableRow)
                            outputArray(randomRead + m_FirstAvailableRow) = index + m_FirstAvailableRow
                        Else
                            success = False
                            outputFail = "Randomize overstepping array of " & _
                                         outputArray.Count & _
                                         " setting elements " & _
                                         (index + m_FirstAvailableRow) & " and " & _
                                         (randomRead + m_FirstAvailableRow) & "."
                            Exit For
                        End If
                    Next
                End If
            Else
                success = False
                outputFail = "No rows defined."
            End If

        Catch excep As Exception
            success = False
            outputFail = clsDPMessage.GenerateExceptionMessageText(excep, System.Reflection.MethodBase.GetCurrentMethod, failMessage, "")
        End Try

        If (Not success) Then
            ' Any failure returns an empty array, so callers test success rather than the
            ' contents.
            ReDim Preserve outputArray(-1)
        End If

        GenerateShuffleTable = outputArray
        General_GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, outputFail, "")
    End Function

    ''' <summary>
    ''' Returns the table name, or an empty string when no routing table could be loaded.
    ''' </summary>
    Public Function RoutingTableName(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                     Optional ByVal failOnUnexpectedState As Boolean = True) As String
        If Storage_LoadRoutingTable(connection, failOnUnexpectedState) Then
            If m_RoutingTable IsNot Nothing Then
                Return m_RoutingTable.TableName
            End If
        End If

        Return ""
    End Function

    Public Function RoutingTableTotalRows(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        ' With failOnUnexpectedState left True, a True result means m_RoutingTable is set, so the
        ' call below has a table to read.
        If Storage_LoadRoutingTable(connection) Then
            Return m_RoutingTable.Memory_TotalRows()
        Else
            Return -1 ' caller will interpret negative as failure
        End If
    End Function

    Public Function RoutingTableSourceRowForTargetRow(ByVal targetRow As Long, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        If Storage_LoadRoutingTable(connection) Then
            Return m_RoutingTable.Memory_SourceRowForTargetRow(targetRow)
        Else
            Return -1 ' caller will interpret negative as failure
        End If
    End Function

    ''' <summary>
    ''' DataAllocationSetForRow uses this to turn a source row into the target row whose block
    ''' decides the set. A failed load gives -1 and a report.
    ''' </summary>
    Public Function RoutingTableTargetRowForSourceRow(ByVal sourceRow As Long, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Dim failMessage As String = ""

        If Storage_LoadRoutingTable(connection) Then
            RoutingTableTargetRowForSourceRow = m_RoutingTable.Memory_TargetRowForSourceRow(sourceRow)
        Else
            RoutingTableTargetRowForSourceRow = -1 ' caller will interpret negative as failure
            failMessage = "Storage_LoadRoutingTable failed."
        End If
        GenerateFailMessage(RoutingTableTargetRowForSourceRow > -1, "DataAllocation.RoutingTableTargetRowForSourceRow", failMessage)
    End Function

    ''' <summary>
    ''' The set-aside rows sit on one side of the window. They come before it, starting at 0, when
    ''' the window starts after row 0, and after it otherwise. Example: 1000 rows with 800 available
    ''' from row 0 put set-aside at 800 to 999.
    ''' </summary>
    Public ReadOnly Property SetAsideSetFirstRow() As Long
        Get
            If m_FirstAvailableRow > 0 Then
                Return 0
            Else
                Return m_TotalAvailableRows
            End If
        End Get
    End Property
    ''' <summary>
    ''' Counts only rows outside the available window; rows left over by percentages under 100 are
    ''' not included.
    ''' </summary>
    Public ReadOnly Property SetAsideSetRows() As Long
        Get
            Return m_TotalRows - m_TotalAvailableRows
        End Get
    End Property
    ''' <summary>
    ''' Records which stored table to load. It is refused for sequential data or a non-positive
    ''' project ID, neither of which uses a routing table.
    ''' </summary>
    Public Function SetRoutingTableInformation(ByVal projectID As Integer, ByVal experimentID As Integer) As Boolean
        Dim success As Boolean = True
        If Not IsSequential AndAlso projectID > 0 Then
            m_RoutingTableProjectID = projectID
            m_RoutingTableExperimentID = experimentID
        Else
            success = False
        End If
        Return success
    End Function
    ''' <summary>
    ''' availableRows 0 means all rows, and firstAvailableRow defaults to 0. A total of 0 or less is
    ''' refused and leaves the layout alone. Counts are recomputed only when one of the three values
    ''' changes, so repeated calls with the same totals keep the current counts.
    ''' </summary>
    Public Function SetTotalRows(ByVal totalRows As Long, _
                                 Optional ByVal availableRows As Long = 0, _
                                 Optional ByVal firstAvailableRow As Long = 0) As Boolean
        Dim success As Boolean = True
        If totalRows <= 0 Then
            success = False

        Else
            If availableRows = 0 Then
                availableRows = totalRows
            End If
            If (m_TotalRows <> totalRows) OrElse _
                (m_TotalAvailableRows <> availableRows) OrElse _
                (m_FirstAvailableRow <> firstAvailableRow) Then
                m_TotalRows = totalRows
                m_TotalAvailableRows = availableRows
                m_FirstAvailableRow = firstAvailableRow
                success = UpdateRowCounts()
            End If
        End If

        Return success
    End Function
    ''' <summary>
    ''' Derives block sizes from the available rows and percentages, then first rows from the
    ''' sequence. Training and validation are rounded with Math.Round, which rounds halves to even.
    ''' When the percentages reach 100, testing takes the remainder, so the three blocks exactly
    ''' fill the window. Example: 1000 rows at 70/20/10 give 700, 200 and 100.
    ''' </summary>
    Public Function UpdateRowCounts() As Boolean
        Dim success As Boolean = True

        m_TrainingSetRows = CLng(Math.Round(m_TotalAvailableRows * m_TrainingSetPercent / 100))
        m_CrossValidationSetRows = CLng(Math.Round(m_TotalAvailableRows * m_CrossValidationSetPercent / 100))
        If (m_TrainingSetPercent + m_CrossValidationSetPercent + m_TestingSetPercent) >= 100 Then
            m_TestingSetRows = m_TotalAvailableRows - (m_TrainingSetRows + m_CrossValidationSetRows)
        Else
            m_TestingSetRows = CLng(Math.Round(m_TotalAvailableRows * m_TestingSetPercent / 100))
        End If
        ' Leave-N-out needs the testing blocks of all segments to cover the window. If they are
        ' too small, one row moves from validation (or from training when validation has 1 row or
        ' fewer) into testing, and a second shortfall fails. Example: 101 rows at 70/20/10 give
        ' 71, 20 and 10, and 10 segments of 10 rows cover only 100. Validation drops to 19 and
        ' testing rises to 11, and ceil(101 / 11) = 10 passes the check.
        If AllocationType = AllocationTypeEnum.LeaveNOut Then
            If Math.Ceiling(100 / m_TestingSetPercent) < Math.Ceiling(m_TotalAvailableRows / m_TestingSetRows) Then
                If m_CrossValidationSetRows > 1 Then
                    m_CrossValidationSetRows -= 1
                Else
                    m_TrainingSetRows -= 1
                End If
                m_TestingSetRows += 1
                If Math.Ceiling(100 / m_TestingSetPercent) < Math.Ceiling(m_TotalAvailableRows / m_TestingSetRows) Then
                    success = False
                End If
            End If
        End If

        ' Blocks are placed back to back from m_FirstAvailableRow in the order the sequence names
        ' them. Random, Stratified and Train_CrossVal_Test all use the training, validation,
        ' testing order.
        Select Case m_DataSequence
            Case DataSequenceEnum.CrossVal_Train_Test
                m_CrossValidationSetFirstRow = m_FirstAvailableRow
                m_TrainingSetFirstRow = m_CrossValidationSetFirstRow + m_CrossValidationSetRows
                m_TestingSetFirstRow = m_TrainingSetFirstRow + m_TrainingSetRows
            Case DataSequenceEnum.Test_Train_CrossVal
                m_TestingSetFirstRow = m_FirstAvailableRow
                m_TrainingSetFirstRow = m_TestingSetFirstRow + m_TestingSetRows
                m_CrossValidationSetFirstRow = m_TrainingSetFirstRow + m_TrainingSetRows
            Case DataSequenceEnum.Test_CrossVal_Train
                m_TestingSetFirstRow = m_FirstAvailableRow
                m_CrossValidationSetFirstRow = m_TestingSetFirstRow + m_TestingSetRows
                m_TrainingSetFirstRow = m_CrossValidationSetFirstRow + m_CrossValidationSetRows
            Case Else
                m_TrainingSetFirstRow = m_FirstAvailableRow
                m_CrossValidationSetFirstRow = m_TrainingSetFirstRow + m_TrainingSetRows
                m_TestingSetFirstRow = m_CrossValidationSetFirstRow + m_CrossValidationSetRows
        End Select

        Return success
    End Function

#End Region

#Region "Storage"

    ''' <summary>
    ''' Fetches the routing table lazily, and does nothing when one is already held. Loading
    ''' requires non-sequential data and a project ID from SetRoutingTableInformation. With
    ''' failOnUnexpectedState False, a missing table, sequential data or an unset ID returns True
    ''' with m_RoutingTable left Nothing.
    ''' </summary>
    Public Function Storage_LoadRoutingTable(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, _
                                             Optional ByVal failOnUnexpectedState As Boolean = True) As Boolean
        Dim success As Boolean = True
        Dim failMessage As String = ""

        If m_RoutingTable Is Nothing Then
            If Not IsSequential AndAlso m_RoutingTableProjectID > 0 Then
                m_RoutingTable = Database_RoutingTableForProjectOrExperiment(m_RoutingTableProjectID, _
                                                                             m_RoutingTableExperimentID, _
                                                                             connection)
                ' Marks the table as fetched here, so ReleaseResources releases it.
                m_RoutingTableLoadedLocally = True

                If m_RoutingTable IsNot Nothing Then
                    If (Not m_RoutingTable.LoadIntoMemory(connection)) Then
                        success = False
                        failMessage = "LoadIntoMemory failed."
                    End If
                ElseIf failOnUnexpectedState Then
                    success = False
                    failMessage = "Routing table not found."
                End If
            ElseIf failOnUnexpectedState Then
                success = False
                failMessage = "Routing table not expected "
                If IsSequential Then
                    failMessage &= "for sequential data."
                Else
                    failMessage &= "since table ID unset."
                End If
            End If
        End If

        GenerateFailMessage(success, "Storage_LoadRoutingTable", failMessage)

        Return success
    End Function

    ''' <summary>
    ''' The row layout fields are all in target row space, after routing.
    ''' Storage_Write_ClassSpecific stores none of them, so a reloaded object needs SetTotalRows
    ''' before row queries.
    ''' </summary>
    Protected m_TotalRows As Long
    ''' <summary>
    ''' Rows in the window that the three blocks share; the rest are set-aside.
    ''' </summary>
    Protected m_TotalAvailableRows As Long
    ''' <summary>
    ''' The start of that window, 0 unless a caller passes a first row.
    ''' </summary>
    Protected m_FirstAvailableRow As Long

    ''' <summary>
    ''' Block sizes, set by UpdateRowCounts.
    ''' </summary>
    Protected m_TrainingSetRows As Long
    Protected m_CrossValidationSetRows As Long
    Protected m_TestingSetRows As Long

    ''' <summary>
    ''' Block starts, set by UpdateRowCounts in the order the sequence gives.
    ''' </summary>
    Protected m_TrainingSetFirstRow As Long
    Protected m_CrossValidationSetFirstRow As Long
    Protected m_TestingSetFirstRow As Long

    ''' <summary>
    ''' The source-to-target row mapping, filled by GenerateRoutingTable or
    ''' Storage_LoadRoutingTable.
    ''' </summary>
    Protected m_RoutingTable As clsDPProjectDataTable
    ''' <summary>
    ''' The current subtask; 0 means none, which turns leave-N-out rotation off.
    ''' </summary>
    Protected m_SubtaskNumber As Integer
    ''' <summary>
    ''' Keys for fetching the stored routing table; a project ID of 0 means they are not set.
    ''' </summary>
    Protected m_RoutingTableProjectID As Integer
    Protected m_RoutingTableExperimentID As Integer
    ''' <summary>
    ''' True when Storage_LoadRoutingTable fetched the current table, which ReleaseResources then
    ''' releases.
    ''' </summary>
    Protected m_RoutingTableLoadedLocally As Boolean

    ''' <summary>
    ''' Reads the eleven stored settings and clears the pending flag. The columns match
    ''' Storage_Write_ClassSpecific and Storage_VerifyTable_ClassSpecific one for one.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Dim success As Boolean = True

        m_Name = CType(dataWrapper(s_Name, False), String)
        m_UsageType = CType(dataWrapper(s_UsageType, False), UsageTypeEnum)
        m_AllocationType = CType(dataWrapper(s_AllocationType, False), AllocationTypeEnum)
        m_TrainingSetPercent = CDbl(dataWrapper(s_TrainingSetPercent, False))
        m_CrossValidationSetPercent = CDbl(dataWrapper(s_CrossValidationSetPercent, False))
        m_TestingSetPercent = CDbl(dataWrapper(s_TestingSetPercent, False))
        m_DataSequence = CType(dataWrapper(s_DataSequence, False), DataSequenceEnum)
        m_RandomizationSeed = CLng(dataWrapper(s_RandomizationSeed, False))
        m_TrainingPassesPerIteration = CLng(dataWrapper(s_TrainingPassesPerIteration, False))
        m_DefaultQuality = CType(dataWrapper(s_DefaultQuality, False), DefaultQualityEnum)
        m_IsSystemAllocation = CBool(dataWrapper(s_IsSystemAllocation, False))

        m_HasPendingChanges = False
        Return success
    End Function
    Public ReadOnly Overrides Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Verifies three composite indices whose columns match the queries below. Usage, quality,
    ''' sequence and name serve QueryStringForDefaults. System flag and name serve the
    ''' QueryStringForDisplay order. Usage, system flag and name serve QueryStringForSelection.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, _
                                                                     ByRef connection As clsDPDatabaseConnectionWrapper) _
                                                                    As Boolean
        Dim success As Boolean = True

        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, _
                                      s_UsageType, s_DefaultQuality, s_DataSequence, s_Name, "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, _
                                      s_IsSystemAllocation, s_Name, "", "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, _
                                      s_UsageType, s_IsSystemAllocation, s_Name, "", "", "", "", "", "", "")

        Return success
    End Function

    ''' <summary>
    ''' Declares one column per stored setting: Name with length 255, the percentages as Double, and
    ''' the enums, seed and pass count through the integer column check.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, _
                                                              ByRef connection As clsDPDatabaseConnectionWrapper, _
                                                              ByRef errorMessage As String, _
                                                              ByRef tableChanged As Boolean)
        Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_UsageType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_AllocationType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Double(success, connection, s_TrainingSetPercent, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Double(success, connection, s_CrossValidationSetPercent, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Double(success, connection, s_TestingSetPercent, errorMessage, tableChanged, 0)
        Storage_VerifyColumn_Integer(success, connection, s_DataSequence, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_RandomizationSeed, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_TrainingPassesPerIteration, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_DefaultQuality, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Boolean(success, connection, s_IsSystemAllocation, errorMessage, tableChanged, False)
    End Sub

    ''' <summary>
    ''' Writes the same eleven settings that Storage_Reload_ClassSpecific reads and clears the
    ''' pending flag. Row layout and routing fields are not written.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Dim success As Boolean = True

        dataWrapper(s_Name, False) = m_Name
        dataWrapper(s_UsageType, False) = m_UsageType
        dataWrapper(s_AllocationType, False) = m_AllocationType
        dataWrapper(s_TrainingSetPercent, False) = m_TrainingSetPercent
        dataWrapper(s_CrossValidationSetPercent, False) = m_CrossValidationSetPercent
        dataWrapper(s_TestingSetPercent, False) = m_TestingSetPercent
        dataWrapper(s_DataSequence, False) = m_DataSequence
        dataWrapper(s_RandomizationSeed, False) = m_RandomizationSeed
        dataWrapper(s_TrainingPassesPerIteration, False) = m_TrainingPassesPerIteration
        dataWrapper(s_DefaultQuality, False) = m_DefaultQuality
        dataWrapper(s_IsSystemAllocation, False) = m_IsSystemAllocation

        m_HasPendingChanges = False

        Return success
    End Function

#End Region

#Region "View Queries"

    ''' <summary>
    ''' Each combo column builder pairs the enum values from 0 to the count sentinel minus 1 with
    ''' labels from the matching array, so the array needs an entry per value.
    ''' </summary>
    Public Shared Function ComboColumnForAllocationTypeForCombo() As clsNDComboColumn
        Dim newComboColumn As New clsNDComboColumn(s_AllocationType, clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
        For index = 0 To CInt(AllocationTypeEnum.NumberOfAllocations) - 1
            newComboColumn.AddComboValue(index, AllocationTypeEnumStringForCombo(index))
        Next
        Return newComboColumn
    End Function
    Public Shared Function ComboColumnForAllocationTypeForGrid() As clsNDComboColumn
        Dim newComboColumn As New clsNDComboColumn(s_AllocationType, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For index = 0 To CInt(AllocationTypeEnum.NumberOfAllocations) - 1
            newComboColumn.AddComboValue(index, AllocationTypeEnumStringForGrid(index))
        Next
        Return newComboColumn
    End Function
    Public Shared Function ComboColumnForDefaultQualityType() As clsNDComboColumn
        Dim newComboColumn As New clsNDComboColumn(s_DefaultQuality, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For index = 0 To CInt(DefaultQualityEnum.NumberOfLevels) - 1
            newComboColumn.AddComboValue(index, DefaultQualityEnumString(index))
        Next
        Return newComboColumn
    End Function
    Public Shared Function ComboColumnForSequenceForCombo() As clsNDComboColumn
        Dim newComboColumn As New clsNDComboColumn(s_DataSequence, clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
        For index = 0 To CInt(DataSequenceEnum.NumberOfSequences) - 1
            newComboColumn.AddComboValue(index, DataSequenceEnumStringForCombo(index))
        Next
        Return newComboColumn
    End Function
    Public Shared Function ComboColumnForSequenceForGrid() As clsNDComboColumn
        Dim newComboColumn As New clsNDComboColumn(s_DataSequence, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For index = 0 To CInt(DataSequenceEnum.NumberOfSequences) - 1
            newComboColumn.AddComboValue(index, DataSequenceEnumStringForGrid(index))
        Next
        Return newComboColumn
    End Function
    Public Shared Function ComboColumnForUsageTypeForCombo() As clsNDComboColumn
        Dim newComboColumn As New clsNDComboColumn(s_UsageType, clsNDComboColumn.ValueTypeEnum.Value_Integer, False)
        For index = 0 To CInt(UsageTypeEnum.NumberOfUsages) - 1
            newComboColumn.AddComboValue(index, UsageTypeEnumStringForCombo(index))
        Next
        Return newComboColumn
    End Function
    Public Shared Function ComboColumnForUsageTypeForGrid() As clsNDComboColumn
        Dim newComboColumn As New clsNDComboColumn(s_UsageType, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For index = 0 To CInt(UsageTypeEnum.NumberOfUsages) - 1
            newComboColumn.AddComboValue(index, UsageTypeEnumStringForGrid(index))
        Next
        Return newComboColumn
    End Function
    Public Shared Function QueryStringForAllDataAllocations() As String
        Return "SELECT * FROM DataAllocations"
    End Function

    ''' <summary>
    ''' Finds stored allocations for one usage and quality, telling sequential from non-sequential
    ''' by whether DataSequence is above Stratified (1) or at most Stratified. The values come from
    ''' enums as integers and go straight into the SQL text.
    ''' </summary>
    Public Shared Function QueryStringForDefaults(ByVal usage As UsageTypeEnum, ByVal quality As DefaultQualityEnum, ByVal sequential As Boolean) As String
        Dim queryString As String = "SELECT * FROM DataAllocations" & _
                                    " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType, False) & " = " & CInt(usage) & ")" & _
                                    " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DefaultQuality, False) & " = " & CInt(quality) & ")"
        If (sequential) Then
            queryString &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DataSequence, False) & " > " & CInt(DataSequenceEnum.Stratified) & ")"
        Else
            queryString &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DataSequence, False) & " <= " & CInt(DataSequenceEnum.Stratified) & ")"
        End If
        Return queryString
    End Function

    ''' <summary>
    ''' Selects the grid columns under short aliases, grouped by the system flag and then sorted by
    ''' name.
    ''' </summary>
    Public Shared Function QueryStringForDisplay() As String
        Dim queryString As String = "SELECT " & clsDPDatabaseAccess.ConstructColumnNameForQuery(s_ID, Storage_TableNameConst, s_ID, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery(s_Name, Storage_TableNameConst, s_Name, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("Usage", Storage_TableNameConst, s_UsageType, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("Allocation", Storage_TableNameConst, s_AllocationType, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("Sequence", Storage_TableNameConst, s_DataSequence, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("Training", Storage_TableNameConst, s_TrainingSetPercent, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("CrossVal", Storage_TableNameConst, s_CrossValidationSetPercent, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("Testing", Storage_TableNameConst, s_TestingSetPercent, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("Seed", Storage_TableNameConst, s_RandomizationSeed, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("Passes", Storage_TableNameConst, s_TrainingPassesPerIteration, True) & _
                                    clsDPDatabaseAccess.ConstructColumnNameForQuery("System", Storage_TableNameConst, s_IsSystemAllocation, False) & _
                                    " FROM DataAllocations" & _
                                    " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsSystemAllocation, False) & "," & _
                                                   clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False)
        Return queryString
    End Function
    Public Shared Function QueryStringForID(ByVal id As Integer) As String
        Return "SELECT * FROM DataAllocations" & _
                " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & id
    End Function
    ''' <summary>
    ''' Lists all allocations for one usage. excludeDefaults keeps only rows with DefaultQuality 0
    ''' (NotDefault), which are the user allocations.
    ''' </summary>
    Public Shared Function QueryStringForSelection(ByVal usage As UsageTypeEnum, _
                                                   Optional ByVal excludeDefaults As Boolean = False) As String
        Dim queryString As String = "SELECT * FROM DataAllocations" & _
                                    " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_UsageType, False) & " = " & CInt(usage) & ")"
        If (excludeDefaults) Then
            queryString &= " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DefaultQuality, False) & " = 0)"
        End If
        queryString &= " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_IsSystemAllocation, False) & "," & _
                                      clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False)

        Return queryString
    End Function

#End Region

End Class
