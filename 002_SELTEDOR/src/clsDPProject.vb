''' <summary>
''' Represents one row of the Projects table. Each column is mirrored in a protected field;
''' Storage_Reload_ClassSpecific reads the fields, Storage_Write_ClassSpecific writes them, and the
''' verify hooks check the table layout. Every Set method and counter property follows one pattern:
''' take the record lock with a refresh, compare against the refreshed field, change it, call
''' HandleChange, and release the lock in Finally. The data allocation is loaded on first use and
''' cached, with a flag that records whether this object loaded it. Deletion has two stages:
''' SetState(Deleted) marks child experiments Deleted, while Storage_Delete_Children removes
''' experiments and then project data tables.
''' </summary>
Friend Class clsDPProject
    Inherits clsDPObject

    ''' <summary>
    ''' How a sequential project's desired value is expressed when PredictionOffset is above zero.
    ''' NumberOfPredictionTypes (3) is a count used as a loop bound, not a real type.
    ''' </summary>
    Public Enum PredictionTypeEnum
        Normal
        ChangeInValue
        PercentChangeInValue
        NumberOfPredictionTypes
    End Enum
    ''' <summary>
    ''' Indexed by PredictionTypeEnum value, so the order must match the enum: index 0 is Normal, 1
    ''' is ChangeInValue, 2 is PercentChangeInValue.
    ''' </summary>
    Public Shared PredictionTypeEnumString() As String = {"Raw Value",
     "Change In Value", "Percent Change"}

    ''' <summary>
    ''' Values are stored as integers and compared numerically in the query builders: Unset=0,
    ''' EntryCreated=1, Submitted=2, DataCleaned=3, _Unused_=4, Deleted=5. Inserting a member would
    ''' shift stored values and break those comparisons.
    ''' </summary>
    Public Enum ProjectStateEnum
        Unset
        ' Set immediately upon local instantiation
        EntryCreated
        Submitted
        ' Submitted data has been cleaned and stored in the database
        DataCleaned
        ' Unused... to provide compatibility in terms of state enums
        _Unused_
        Deleted
    End Enum
    ''' <summary>
    ''' Indexed by ProjectStateEnum value; the empty entry sits at index 4 for _Unused_, so Deleted
    ''' (5) still maps to "Deleted".
    ''' </summary>
    Public Shared ProjectStateEnumString() As String = {"Unset", "Entry Created",
     "Submitted", "Data Cleaned", "", "Deleted"}

    ''' <summary>
    ''' NumberOfProjectTypes (3) is a count used as a loop bound by ComboColumnForProjectType; it is
    ''' not a real type.
    ''' </summary>
    Public Enum ProjectTypeEnum
        Unset
        Classification
        FunctionApproximation
        NumberOfProjectTypes
    End Enum
    ''' <summary>
    ''' Indexed by ProjectTypeEnum value, including Unset at index 0, because the combo column lists
    ''' every value from Unset up.
    ''' </summary>
    Public Shared ProjectTypeEnumString() As String = {"Unset", "Classify", "Approximate"}

    Public Const Object_ClassNameConst As String = "clsDPProject"
    Public Const Object_ClassFriendlyNameConst As String = "Project"
    ''' <summary>
    ''' Used both by Storage_TableName and directly inside the shared query builders, which cannot
    ''' reach the instance property.
    ''' </summary>
    Public Const Storage_TableNameConst As String = "Projects"

    ' These are shadows of the values in the database.
    Protected m_Name As String
    ''' <summary>
    ''' SetState treats Deleted as terminal: once this field holds Deleted, it only accepts Deleted
    ''' again.
    ''' </summary>
    Protected m_State As ProjectStateEnum

    ' Data
    Protected m_DataAllocationID As Integer
    Protected m_DataIsSequential As Boolean
    ''' <summary>
    ''' Number of rows ahead being predicted; together with m_DataIsSequential it decides
    ''' IsPrediction, and it controls the report texts and the column suffix.
    ''' </summary>
    Protected m_PredictionOffset As Integer
    Protected m_PredictionType As PredictionTypeEnum

    Protected m_ProjectType As ProjectTypeEnum

    ' Notes for the project.
    Protected m_Notes As String

    ''' <summary>
    ''' Filled from MyComputerID on creation, or by SetState when it is still 0 and the state moves
    ''' to EntryCreated or Submitted. QueryStringForAbandoned joins on it to find projects whose
    ''' creator is offline.
    ''' </summary>
    Protected m_CreatingComputerID As Integer

    ''' <summary>
    ''' Counters for the last local numbers handed out. The Next... properties raise them under the
    ''' record lock, and FreeLocalExperimentNumber can roll the experiment counter back by one.
    ''' </summary>
    Protected m_LastLocalExperimentNumber As Integer
    Protected m_LastLocalModelNumber As Integer
    Protected m_LastLocalPartialModelNumber As Integer

    ' Shadows
    Protected m_DataAllocation As clsDPDataAllocation
    ''' <summary>
    ''' True when this object loaded m_DataAllocation itself. Only then do ReleaseResources and
    ''' SetDataAllocationID call the allocation's ReleaseResources.
    ''' </summary>
    Protected m_DataAllocationLoadedLocally As Boolean

    ' Cache
    Protected m_TotalRows As Integer

    ''' <summary>
    ''' Column names shared by reload, write, table verification, index verification and the query
    ''' builders. Renaming one changes the database column it maps to everywhere at once.
    ''' </summary>
    Public Const s_Name As String = "Name"
    Public Const s_State As String = "State"
    Public Const s_DataAllocationID As String = "DataAllocationID"
    Public Const s_DataIsSequential As String = "DataIsSequential"
    Public Const s_PredictionOffset As String = "PredictionOffset"
    Public Const s_PredictionType As String = "PredictionType"
    Public Const s_ProjectType As String = "ProjectType"
    Public Const s_Notes As String = "Notes"
    Public Const s_CreatingComputerID As String = "CreatingComputerID"
    Public Const s_LastLocalExperimentNumber As String = "LastLocalExperimentNumber"
    Public Const s_LastLocalModelNumber As String = "LastLocalModelNumber"
    Public Const s_LastLocalPartialModelNumber As String = "LastLocalPartialModelNumber"

    ''' <summary>
    ''' Creates an empty object with no storage activity; it is left for the caller to populate.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub

    ''' <summary>
    ''' Builds the object from the current row of an open data set through the base Storage_Reload.
    ''' SetState and the delete routines use this constructor to load children while walking a
    ''' result set.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)

        Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' Creates and stores a new project record. The state starts at EntryCreated, the type at
    ''' Classification, and the creator is this computer. Storage_Add runs last so the row is
    ''' written with these values already set.
    ''' </summary>
    Public Sub New(name As String, dataAllocationID As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)

        m_Name = name
        m_State = ProjectStateEnum.EntryCreated
        m_DataAllocationID = dataAllocationID
        m_ProjectType = ProjectTypeEnum.Classification
        m_CreatingComputerID = MyComputerID()

        Storage_Add(connection, "")
    End Sub

    ''' <summary>
    ''' Resets every field to its empty value; the result comes from the base Clear_Object. The
    ''' cached allocation is dropped without being released, so resources should be released before
    ''' clearing.
    ''' </summary>
    Overrides Function Clear() As Boolean

        Clear = Clear_Object()

        m_Name = ""
        m_State = ProjectStateEnum.Unset

        m_DataAllocationID = 0
        m_DataIsSequential = False
        m_DataAllocation = Nothing

        m_ProjectType = ProjectTypeEnum.Unset

        m_PredictionOffset = 0
        m_PredictionType = PredictionTypeEnum.Normal

        m_Notes = ""

        m_CreatingComputerID = 0

        m_LastLocalExperimentNumber = 0
        m_LastLocalModelNumber = 0
        m_LastLocalPartialModelNumber = 0

        m_DataAllocationLoadedLocally = False

        ' Restores the "not cached" sentinel so the next TotalRows call queries the database
        ' again.
        m_TotalRows = -1

    End Function

    ''' <summary>
    ''' Releases base resources first, then the cached data allocation. The allocation's own
    ''' ReleaseResources runs only if this object loaded it; otherwise only the reference is
    ''' dropped. Any failure, including an exception, turns the result False.
    ''' </summary>
    Overrides Function ReleaseResources() As Boolean
        Dim dataAllocation As clsDPDataAllocation

        ReleaseResources = MyBase.ReleaseResources()

        Try
            If m_DataAllocation IsNot Nothing Then
                ' The field is cleared before the allocation is released, so even if the release
                ' throws, this object no longer holds the allocation.
                dataAllocation = m_DataAllocation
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

    Public Overrides ReadOnly Property Object_ClassID As ObjectClassIDEnum
        Get
            Object_ClassID = ObjectClassIDEnum.Project
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName As String
        Get
            Object_ClassFriendlyName = Object_ClassFriendlyNameConst
        End Get
    End Property

    ''' <summary>
    ''' Always the ReportString text, with "Project: " put in front when includeTypeForEmail is
    ''' True; the other two options have no effect here.
    ''' </summary>
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Object_MessageSourceText = ReportString
            If includeTypeForEmail = True Then
                Object_MessageSourceText = "Project: " & Object_MessageSourceText
            End If
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the numeric ID when the name is empty; for example, an unnamed project with ID
    ''' 42 reports "Project #42".
    ''' </summary>
    Public Overrides ReadOnly Property ReportString As String
        Get
            If m_Name <> "" Then
                ReportString = m_Name
            Else
                ReportString = "Project #" & m_ID
            End If
        End Get
    End Property

    ' function to fetch the data allocation with temporary storage
    Public ReadOnly Property DataAllocation(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As clsDPDataAllocation
        Get
            DataAllocation = Nothing
            If Storage_LoadDataAllocation(connection) = True Then
                DataAllocation = m_DataAllocation
            End If
        End Get
    End Property

    Public ReadOnly Property DataAllocationID() As Long
        Get
            DataAllocationID = m_DataAllocationID
        End Get
    End Property

    ''' <summary>
    ''' Refuses zero or negative IDs before taking any lock. When the ID really changes, the cached
    ''' allocation is released (if this object loaded it) and dropped, so the next access loads the
    ''' allocation for the new ID. An unchanged value returns True without calling HandleChange.
    ''' </summary>
    Public Function SetDataAllocationID(ByVal value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If value <= 0 Then
            success = False
        Else

            ' The lock-and-refresh comes before the comparison, so the check runs against the
            ' current database value rather than a stale copy.
            If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
                Try
                    If value <> m_DataAllocationID Then
                        m_DataAllocationID = value
                        If m_DataAllocation IsNot Nothing AndAlso m_DataAllocationLoadedLocally Then m_DataAllocation.ReleaseResources()
                        m_DataAllocation = Nothing
                        m_DataAllocationLoadedLocally = False
                        success = HandleChange(connection)
                    End If
                Catch ex As Exception
                    success = False
                Finally
                    ' Runs whether or not the change succeeded or threw, so the record lock is
                    ' never left held by this method.
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                success = False
            End If
        End If

        Return success
    End Function

    Public ReadOnly Property DataIsSequential() As Boolean
        Get
            DataIsSequential = m_DataIsSequential
        End Get
    End Property

    ''' <summary>
    ''' Uses the standard setter pattern: lock with refresh, compare, store, HandleChange, then
    ''' unlock in Finally. Returns False if the lock could not be taken.
    ''' </summary>
    Public Function SetDataIsSequential(ByVal value As Boolean, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If value <> m_DataIsSequential Then
                    m_DataIsSequential = value
                    success = HandleChange(connection)
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' A cheap value that changes when the state or name changes: the state's number plus the
    ''' character codes of the name. For example, state Submitted (2) and name "AB" give 2 + 65 + 66
    ''' = 133.
    ''' </summary>
    Public ReadOnly Property DisplayChecksum() As Integer
        Get
            Dim bytValue As Char
            Dim index As Integer

            DisplayChecksum = CInt(m_State)
            Try
                For index = 0 To m_Name.Length - 1
                    bytValue = m_Name(index)
                    DisplayChecksum += Convert.ToInt32(bytValue)
                Next

            Catch ex As Exception
                DisplayChecksum += m_Name.Length
            End Try

        End Get
    End Property

    ''' <summary>
    ''' True only for sequential data with a positive offset; an offset of 0, or non-sequential
    ''' data, means the project is not predicting ahead.
    ''' </summary>
    Public ReadOnly Property IsPrediction() As Boolean
        Get
            IsPrediction = (CBool(m_DataIsSequential) AndAlso (m_PredictionOffset > 0))
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Name = m_Name
        End Get
    End Property

    ''' <summary>
    ''' Standard setter pattern; setting the same name again returns True without writing anything.
    ''' </summary>
    Public Function SetName(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If value <> m_Name Then
                    m_Name = value
                    success = HandleChange(connection)
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Reading this property has side effects: under the record lock it raises the stored
    ''' experiment counter and writes it through HandleChange. It returns the new number, or 0 if
    ''' the lock, write or anything else failed. Two readers cannot get the same number while the
    ''' lock is held.
    ''' </summary>
    Public ReadOnly Property NextLocalExperimentNumber(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            NextLocalExperimentNumber = 0
            Dim success As Boolean = True

            If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
                Try
                    ' The counter is raised before HandleChange, so the increment is stored
                    ' together with the change.
                    m_LastLocalExperimentNumber += 1
                    If HandleChange(connection) = True Then
                        NextLocalExperimentNumber = m_LastLocalExperimentNumber
                    Else
                        success = False
                    End If
                Catch ex As Exception
                    success = False
                Finally
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                success = False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rolls the experiment counter back only when the number freed is the last one handed out. For
    ''' example, with last=7, freeing 7 sets it to 6, while freeing 5 leaves it at 7 and still
    ''' returns True. A failure is reported through GenerateFailMessage.
    ''' </summary>
    Public Function FreeLocalExperimentNumber(experimentNumber As Integer, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If m_LastLocalExperimentNumber = experimentNumber Then
                    m_LastLocalExperimentNumber -= 1
                    success = HandleChange(connection)
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        FreeLocalExperimentNumber = success

    End Function

    ''' <summary>
    ''' Like NextLocalExperimentNumber, but keeps two independent sequences: forPartialModel picks
    ''' the partial-model counter, otherwise the full-model counter is used. Returns 0 on any
    ''' failure.
    ''' </summary>
    Public ReadOnly Property NextLocalModelNumber(Optional forPartialModel As Boolean = False, Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As Integer
        Get
            Dim success As Boolean = True
            NextLocalModelNumber = 0

            If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
                Try
                    If forPartialModel = True Then
                        m_LastLocalPartialModelNumber += 1
                    Else
                        m_LastLocalModelNumber += 1
                    End If
                    If HandleChange(connection) = True Then
                        If forPartialModel = True Then
                            NextLocalModelNumber = m_LastLocalPartialModelNumber
                        Else
                            NextLocalModelNumber = m_LastLocalModelNumber
                        End If
                    Else
                        success = False
                    End If
                Catch ex As Exception
                    success = False
                Finally
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                success = False
            End If
        End Get
    End Property

    Public ReadOnly Property Notes() As String
        Get
            Notes = m_Notes
        End Get
    End Property

    ''' <summary>
    ''' Standard setter pattern for the free-text notes, which are stored in a memo column with no
    ''' length limit in the table definition.
    ''' </summary>
    Public Function SetNotes(ByVal value As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If value <> m_Notes Then
                    m_Notes = value
                    success = HandleChange(connection)
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Builds the label suffix for the desired column. For example, offset 5 with
    ''' PercentChangeInValue gives " (+5,%Ch)", offset 3 with Normal gives " (+3)", and an offset of
    ''' 0 or less gives " (+)".
    ''' </summary>
    Public ReadOnly Property OffsetDesiredColumnSuffix() As String
        Get
            If m_PredictionOffset > 0 Then

                OffsetDesiredColumnSuffix = " (+" & m_PredictionOffset
                If m_PredictionType = PredictionTypeEnum.ChangeInValue Then
                    OffsetDesiredColumnSuffix = OffsetDesiredColumnSuffix + ",Ch"
                ElseIf m_PredictionType = PredictionTypeEnum.PercentChangeInValue Then
                    OffsetDesiredColumnSuffix = OffsetDesiredColumnSuffix + ",%Ch"
                End If
                OffsetDesiredColumnSuffix = OffsetDesiredColumnSuffix + ")"
            Else
                OffsetDesiredColumnSuffix = " (+)"
            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns -1 when the allocation cannot be loaded or no rows are known. For a Standard
    ''' allocation, the row count is pushed into the allocation and its training-set first row is
    ''' returned; any other allocation type starts at row 0. useRawRowsForEstimateIfNotAvailable is
    ''' passed on to TotalRows.
    ''' </summary>
    Public ReadOnly Property OptimizationFirstRow(Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional useRawRowsForEstimateIfNotAvailable As Boolean = False) As Long
        Get
            Dim rows As Long
            Dim usedEstimate As Boolean

            OptimizationFirstRow = -1

            If Storage_LoadDataAllocation(connection) = True Then
                rows = TotalRows(connection, useRawRowsForEstimateIfNotAvailable, usedEstimate)

                If rows > 0 Then
                    If m_DataAllocation.AllocationType = clsDPDataAllocation.AllocationTypeEnum.Standard Then
                        ' SetTotalRows must succeed before TrainingSetFirstRow is read, because
                        ' the first row is taken from the allocation after the count is set; on
                        ' failure the result stays -1.
                        If m_DataAllocation.SetTotalRows(rows, 0, 0) = True Then
                            OptimizationFirstRow = m_DataAllocation.TrainingSetFirstRow
                        End If
                    Else
                        OptimizationFirstRow = 0
                    End If
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Row count used for optimization. A Standard allocation returns its training-set row count
    ''' after SetTotalRows; any other type returns the total row count itself, which can be -1 when
    ''' nothing is known. Returns -1 if the allocation cannot be loaded.
    ''' </summary>
    Public ReadOnly Property OptimizationRows(Optional connection As clsDPDatabaseConnectionWrapper = Nothing, Optional useRawRowsForEstimateIfNotAvailable As Boolean = False) As Long
        Get
            Dim rows As Long
            Dim usedEstimate As Boolean

            OptimizationRows = -1

            If Storage_LoadDataAllocation(connection) = True Then
                rows = TotalRows(connection, useRawRowsForEstimateIfNotAvailable, usedEstimate)

                If m_DataAllocation.AllocationType = clsDPDataAllocation.AllocationTypeEnum.Standard Then
                    If m_DataAllocation.SetTotalRows(rows, 0, 0) = True Then
                        OptimizationRows = m_DataAllocation.TrainingSetRows
                    End If
                Else
                    OptimizationRows = rows
                End If
            End If


        End Get
    End Property

    Public ReadOnly Property PredictionOffset() As Integer
        Get
            PredictionOffset = m_PredictionOffset
        End Get
    End Property

    ''' <summary>
    ''' Standard setter pattern. The offset affects IsPrediction, OffsetDesiredColumnSuffix and
    ''' Report_DesiredDescription.
    ''' </summary>
    Public Function SetPredictionOffset(ByVal value As Integer, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If value <> m_PredictionOffset Then
                    m_PredictionOffset = value
                    success = HandleChange(connection)
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    Public ReadOnly Property PredictionType() As PredictionTypeEnum
        Get
            PredictionType = m_PredictionType
        End Get
    End Property

    ''' <summary>
    ''' Standard setter pattern. The type only changes the wording and suffix when PredictionOffset
    ''' is above zero.
    ''' </summary>
    Public Function SetPredictionType(ByVal value As PredictionTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If value <> m_PredictionType Then
                    m_PredictionType = value
                    success = HandleChange(connection)
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    Public ReadOnly Property ProjectType() As ProjectTypeEnum
        Get
            ProjectType = m_ProjectType
        End Get
    End Property

    ''' <summary>
    ''' Standard setter pattern for the project type.
    ''' </summary>
    Public Function SetProjectType(ByVal value As ProjectTypeEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If value <> m_ProjectType Then
                    m_ProjectType = value
                    success = HandleChange(connection)
                End If
            Catch ex As Exception
                success = False
            Finally
                Storage_ReleaseRecordLock(connection)
            End Try
        Else
            success = False
        End If

        Return success
    End Function

    ''' <summary>
    ''' Loads the allocation if needed. When the load fails, it returns a fixed "not available" text
    ''' instead of Nothing.
    ''' </summary>
    Public ReadOnly Property Report_DataDescription(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            If Storage_LoadDataAllocation(connection) Then
                Report_DataDescription = "Project Data: " + m_DataAllocation.Description
            Else
                Report_DataDescription = "Project data information not available."
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a sentence from the project type, offset and prediction type, then appends the
    ''' desired column names from the raw external data table. For example, FunctionApproximation
    ''' with offset 2 and ChangeInValue gives "This project is predicting  change in " plus the
    ''' columns. When no table or names are found, it ends with "desired columns.".
    ''' </summary>
    Public ReadOnly Property Report_DesiredDescription(Optional connection As clsDPDatabaseConnectionWrapper = Nothing) As String
        Get
            Dim projectDataTable As clsDPProjectDataTable
            Dim desiredColumnsString As String

            If Me.ProjectType = ProjectTypeEnum.Classification Then
                Report_DesiredDescription = "This project is classifying data based on "
            Else
                If Me.PredictionOffset > 0 Then
                    Report_DesiredDescription = "This project is predicting "
                    If Me.PredictionType = PredictionTypeEnum.ChangeInValue Then
                        Report_DesiredDescription += " change in "
                    ElseIf Me.PredictionType = PredictionTypeEnum.PercentChangeInValue Then
                        Report_DesiredDescription += " percent change in "
                    End If
                Else
                    Report_DesiredDescription = "This project is approximating "
                End If
            End If


            desiredColumnsString = ""
            ' The raw table is used here rather than the clean one, so the description is
            ' available before the data has been cleaned.
            projectDataTable = Database_ProjectDataTableForProjectID(m_ID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, connection)
            If projectDataTable IsNot Nothing Then
                desiredColumnsString = projectDataTable.DesiredColumnString(connection)
            End If
            If desiredColumnsString = "" Then desiredColumnsString = "desired columns"
            Report_DesiredDescription += desiredColumnsString + "."
        End Get
    End Property

    Public ReadOnly Property State() As ProjectStateEnum
        Get
            State = m_State
        End Get
    End Property

    ''' <summary>
    ''' Under the record lock, a Deleted project stays Deleted: asking for Deleted again returns
    ''' True, any other state returns False, and nothing is written. Otherwise the new state is
    ''' stored and, when it is Deleted, every child experiment is marked Deleted. Any failure or
    ''' exception makes the result False, and the lock is released in Finally.
    ''' </summary>
    Public Function SetState(ByVal value As ProjectStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean = True

        If Storage_RequestRecordLockAndRefresh(connection, True) = True Then
            Try
                If m_State = ProjectStateEnum.Deleted Then
                    success = (value = ProjectStateEnum.Deleted)
                Else

                    If value <> m_State Then
                        m_State = value
                        ' The creator ID is filled in only if it was never set, and only for the
                        ' two early states, so a later state change never replaces the original
                        ' creator.
                        If m_CreatingComputerID = 0 Then
                            If (value = ProjectStateEnum.EntryCreated) OrElse (value = ProjectStateEnum.Submitted) Then
                                ' Update computer ID
                                m_CreatingComputerID = MyComputerID()
                            End If
                        End If
                        success = HandleChange(connection)

                        ' Child experiments are only marked Deleted here, not removed;
                        ' Storage_Delete_Children removes records.
                        If m_State = ProjectStateEnum.Deleted Then
                            ' Delete all child experiments
                            Dim experimentList As List(Of clsDPExperiment)
                            Dim experimentGetString As String
                            Dim dataWrapper As clsDPDataSetWrapper
                            Dim localExperiment As clsDPExperiment

                            experimentList = New List(Of clsDPExperiment)

                            ' Loads all experiments for this project into memory first and closes
                            ' the reader before changing any of them, so the update does not run
                            ' while the result set is still open.
                            experimentGetString = clsDPExperiment.QueryStringForProjectID(CType(ID, Integer), False)
                            If experimentGetString <> "" Then
                                dataWrapper = g_DBAccess.GetDataSetWrapper(experimentGetString, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                                If dataWrapper IsNot Nothing Then
                                    Try
                                        Do Until dataWrapper.EOF
                                            experimentList.Add(New clsDPExperiment(dataWrapper))
                                            dataWrapper.MoveNext()
                                        Loop
                                    Catch ex As Exception
                                        success = False
                                    Finally
                                        dataWrapper.Close()
                                        dataWrapper = Nothing
                                    End Try
                                Else
                                    success = False
                                End If
                            Else
                                success = False
                            End If

                            ' Experiments are marked only when the whole list loaded; a partial
                            ' list leaves every child untouched and the result False.
                            If success Then
                                For Each localExperiment In experimentList
                                    If Not localExperiment.SetState(clsDPExperiment.ExperimentStateEnum.Deleted, Nothing, False, #1/1/1900#) Then success = False
                                Next localExperiment

                            End If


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

        Return success
    End Function

    ''' <summary>
    ''' Returns the cached count when present. Otherwise it asks the clean external data table and
    ''' caches its count only when that table is in the CleanData state. Failing that, and only if
    ''' allowed, it returns the raw table's count as an uncached estimate and sets usedEstimate. The
    ''' result is -1 when nothing is available. usedEstimate is never reset to False here, so
    ''' callers should pass it in as False.
    ''' </summary>
    Public Function TotalRows(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional useRawRowsForEstimateIfNotAvailable As Boolean = False, Optional ByRef usedEstimate As Boolean = False) As Long
        Dim projectDataTable As clsDPProjectDataTable

        TotalRows = m_TotalRows
        If TotalRows = -1 Then
            projectDataTable = Database_ProjectDataTableForProjectID(m_ID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Clean, connection)
            If projectDataTable IsNot Nothing Then
                If projectDataTable.State = clsDPProjectDataTable.DataTableStateEnum.CleanData Then
                    m_TotalRows = projectDataTable.TotalRows(connection)
                    TotalRows = m_TotalRows
                End If
            End If

            If TotalRows = -1 Then
                If useRawRowsForEstimateIfNotAvailable = True Then
                    projectDataTable = Database_ProjectDataTableForProjectID(m_ID, clsDPProjectDataTable.UsageTypeEnum.ExternalData_Raw, connection)
                    If projectDataTable IsNot Nothing Then
                        ' The raw count is deliberately not stored in m_TotalRows, so a later call
                        ' still checks for clean data first.
                        TotalRows = projectDataTable.TotalRows(connection)
                        usedEstimate = True
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Tells the base class that Projects rows take part in record locking, which the
    ''' lock-and-refresh calls in every setter rely on.
    ''' </summary>
    Protected Overrides Function Storage_ClassSupportsRecordLocking() As Boolean
        Storage_ClassSupportsRecordLocking = True
    End Function

    ''' <summary>
    ''' Deletes the project's experiments and then its project data tables. Data-table deletion runs
    ''' even when experiment deletion failed, so as much as possible is removed. A stop request
    ''' makes each remaining experiment count as a failure without deleting it.
    ''' </summary>
    Protected Overrides _
     Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByVal threadController As clsDPThreadController = Nothing) _
     As Boolean
        Dim success As Boolean
        Dim experimentList As List(Of clsDPExperiment)
        Dim experimentGetString As String
        Dim dataWrapper As clsDPDataSetWrapper
        Dim localExperiment As clsDPExperiment

        success = True

        ' Delete all experiments.
        If success Then
            experimentList = New List(Of clsDPExperiment)

            ' Load list of experiments into "experimentList" 
            experimentGetString = clsDPExperiment.QueryStringForProjectID(CType(ID, Integer), False)
            If experimentGetString <> "" Then
                dataWrapper = g_DBAccess.GetDataSetWrapper(experimentGetString, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If dataWrapper IsNot Nothing Then
                    Try
                        Do Until dataWrapper.EOF
                            experimentList.Add(New clsDPExperiment(dataWrapper))
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "clsDPExperiment", "")
                    Finally
                        ' The reader is closed in Finally, so it is released even when building an
                        ' experiment from a row throws.
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try
                Else
                    success = False
                    errorMessage = "Could not access experiments: " + g_DBAccess.GetLastError("")
                End If
            Else
                success = False
                errorMessage = "Could not get clsDPExperiment query."
            End If

            ' Delete all objects
            If success Then
                For Each localExperiment In experimentList
                    ' The stop flag is checked before each deletion, so a stop takes effect
                    ' between experiments, never partway through one.
                    If (threadController IsNot Nothing) AndAlso (threadController.StopRequested(False) = True) Then
                        success = False
                    ElseIf Not localExperiment.Storage_Delete(errorMessage, connection, threadController) Then
                        success = False
                    End If
                Next localExperiment
            End If

        End If

        If Storage_Delete_ProjectData(errorMessage, connection, threadController) = False Then
            success = False
        End If

        ' The first argument is True on success and also when a stop was requested, so a requested
        ' halt is handled like a success when the message is generated.
        GenerateFailMessage((success = True) OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested(False) = True), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Storage_Delete_Children = success
    End Function

    ''' <summary>
    ''' Loads every project data table for this project into a list, querying with usage type Unset,
    ''' closes the reader, then deletes each table. It checks for a stop request before each
    ''' deletion. Errors are written into errorMessage, which is shared by reference with the
    ''' caller.
    ''' </summary>
    Function Storage_Delete_ProjectData(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing,
                                        Optional ByVal threadController As clsDPThreadController = Nothing) As Boolean
        Dim success As Boolean
        Dim projectTableList As List(Of clsDPProjectDataTable)
        Dim getString As String
        Dim dataWrapper As clsDPDataSetWrapper
        Dim projectTable As clsDPProjectDataTable

        success = True

        ' Delete all tables associated with project
        If success Then
            projectTableList = New List(Of clsDPProjectDataTable)

            ' Load list of tables into "projectTableList" 
            getString = clsDPProjectDataTable.QueryStringForProjectID(CType(ID, Integer), clsDPProjectDataTable.UsageTypeEnum.Unset)
            If getString <> "" Then
                dataWrapper = g_DBAccess.GetDataSetWrapper(getString, Nothing, clsDPDataSetWrapper.LockTypeEnum.ReadOnly_NoLock, 30, True, False)
                If dataWrapper IsNot Nothing Then
                    Try
                        Do Until dataWrapper.EOF
                            projectTableList.Add(New clsDPProjectDataTable(dataWrapper))
                            dataWrapper.MoveNext()
                        Loop
                    Catch ex As Exception
                        success = False
                        errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "clsDPProjectDataTable", "")
                    Finally
                        dataWrapper.Close()
                        dataWrapper = Nothing
                    End Try
                Else
                    success = False
                    errorMessage = "Could not access data tables: " + g_DBAccess.GetLastError("")
                End If
            Else
                success = False
                errorMessage = "Could not get clsDPProjectDataTable query."
            End If

            ' Delete all objects
            If success Then
                For Each projectTable In projectTableList
                    If (threadController IsNot Nothing) AndAlso (threadController.StopRequested(False) = True) Then
                        success = False
                    ElseIf Not projectTable.Storage_Delete(errorMessage, connection, threadController) Then
                        success = False
                    End If
                Next projectTable
            End If
        End If

        GenerateFailMessage((success = True) OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested(False) = True), System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
        Storage_Delete_ProjectData = success
    End Function

    ''' <summary>
    ''' Loads the allocation only when none is cached, so repeated calls hit the database once. An
    ''' allocation ID of 0 fails without a query. The loaded-locally flag is set as soon as a load
    ''' is attempted, and the method returns False if the lookup gave Nothing.
    ''' </summary>
    Protected Function Storage_LoadDataAllocation(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean

        success = True

        If m_DataAllocation Is Nothing Then

            If m_DataAllocationID <> 0 Then
                m_DataAllocation = Database_DataAllocationForID(m_DataAllocationID, connection)
                m_DataAllocationLoadedLocally = True
                If m_DataAllocation Is Nothing Then success = False
            Else
                success = False
            End If
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), "", "")
        Storage_LoadDataAllocation = success
    End Function

    ''' <summary>
    ''' Copies each column of the current row into its field by column name, so the order of these
    ''' lines does not matter. A column value that cannot be converted to its field's type throws
    ''' out of this method.
    ''' </summary>
    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        Storage_Reload_ClassSpecific = True

        m_Name = CType(dataWrapper(s_Name), String)
        m_State = CType(dataWrapper(s_State), ProjectStateEnum)
        m_DataAllocationID = CType(dataWrapper(s_DataAllocationID), Integer)
        m_DataIsSequential = CType(dataWrapper(s_DataIsSequential), Boolean)
        m_PredictionOffset = CType(dataWrapper(s_PredictionOffset), Integer)
        m_PredictionType = CType(dataWrapper(s_PredictionType), PredictionTypeEnum)
        m_ProjectType = CType(dataWrapper(s_ProjectType), ProjectTypeEnum)
        m_Notes = CType(dataWrapper(s_Notes), String)
        m_CreatingComputerID = CType(dataWrapper(s_CreatingComputerID), Integer)
        m_LastLocalExperimentNumber = CType(dataWrapper(s_LastLocalExperimentNumber), Integer)
        m_LastLocalModelNumber = CType(dataWrapper(s_LastLocalModelNumber), Integer)
        m_LastLocalPartialModelNumber = CType(dataWrapper(s_LastLocalPartialModelNumber), Integer)

    End Function


    ''' <summary>
    ''' Returns the shared table-name constant so instance storage code and the shared query
    ''' builders use the same table.
    ''' </summary>
    Public Overrides ReadOnly Property Storage_TableName As String
        Get
            Storage_TableName = Storage_TableNameConst
        End Get
    End Property

    ''' <summary>
    ''' Verifies two indices: (State, Name), which matches the state filters and name ordering in
    ''' QueryStringForDisplay, and (State, CreatingComputerID, ID), which matches the filters in
    ''' QueryStringForAbandoned. The shared success flag is passed by reference through both checks.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean

        success = True

        Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_State, s_Name, "", "", "", "", "", "", "", "")
        Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_State, s_CreatingComputerID, s_ID, "", "", "", "", "", "", "")
        Storage_VerifyIndices_ClassSpecific = success
    End Function

    ''' <summary>
    ''' Checks each column's type and default through the base helpers. The Name width of 255 must
    ''' match the limit used in Storage_Write_ClassSpecific. success and tableChanged accumulate
    ''' across all the calls.
    ''' </summary>
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_DataAllocationID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Boolean(success, connection, s_DataIsSequential, errorMessage, tableChanged, False)
        Storage_VerifyColumn_Integer(success, connection, s_PredictionOffset, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_PredictionType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_ProjectType, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Memo(success, connection, s_Notes, errorMessage, tableChanged, "")
        Storage_VerifyColumn_Integer(success, connection, s_CreatingComputerID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_LastLocalExperimentNumber, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_LastLocalModelNumber, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_LastLocalPartialModelNumber, errorMessage, tableChanged, 0, False)

    End Sub

    ''' <summary>
    ''' Writes every field back into the current row. Name goes through SetStringValue with the same
    ''' 255 limit as the column definition; the enums are stored as their integer values.
    ''' </summary>
    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        Storage_Write_ClassSpecific = True

        dataWrapper.SetStringValue(s_Name, m_Name, 255)
        dataWrapper(s_DataAllocationID) = m_DataAllocationID
        dataWrapper(s_State) = m_State
        dataWrapper(s_DataIsSequential) = m_DataIsSequential
        dataWrapper(s_PredictionOffset) = m_PredictionOffset
        dataWrapper(s_PredictionType) = m_PredictionType
        dataWrapper(s_ProjectType) = m_ProjectType
        dataWrapper(s_Notes) = m_Notes
        dataWrapper(s_CreatingComputerID) = m_CreatingComputerID
        dataWrapper(s_LastLocalExperimentNumber) = m_LastLocalExperimentNumber
        dataWrapper(s_LastLocalModelNumber) = m_LastLocalModelNumber
        dataWrapper(s_LastLocalPartialModelNumber) = m_LastLocalPartialModelNumber

    End Function

    ''' <summary>
    ''' Builds an integer combo column listing every prediction type with its display text, from
    ''' Normal (0) up to one below NumberOfPredictionTypes: three entries, 0 to 2. An empty column
    ''' name falls back to the PredictionType column.
    ''' </summary>
    Public Shared Function ComboColumnForPredictionType(Optional overrideColumnName As String = "") As clsNDComboColumn

        If overrideColumnName = "" Then
            overrideColumnName = s_PredictionType
        End If

        ComboColumnForPredictionType = New clsNDComboColumn(overrideColumnName, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        For index As Integer = CType(PredictionTypeEnum.Normal, Integer) To CType(PredictionTypeEnum.NumberOfPredictionTypes, Integer) - 1
            ComboColumnForPredictionType.AddComboValue(index, PredictionTypeEnumString(index))
        Next index
    End Function


    ''' <summary>
    ''' Same as the prediction-type combo, but starts at Unset, so the column offers 0 "Unset", 1
    ''' "Classify" and 2 "Approximate".
    ''' </summary>
    Public Shared Function ComboColumnForProjectType(Optional overrideColumnName As String = "") As clsNDComboColumn

        If overrideColumnName = "" Then
            overrideColumnName = s_ProjectType
        End If

        ComboColumnForProjectType = New clsNDComboColumn(overrideColumnName, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)

        For index As Integer = CType(ProjectTypeEnum.Unset, Integer) To CType(ProjectTypeEnum.NumberOfProjectTypes, Integer) - 1
            ComboColumnForProjectType.AddComboValue(index, ProjectTypeEnumString(index))
        Next index
    End Function

    ''' <summary>
    ''' Selects EntryCreated projects joined to their creating computer. With activeProjectID 0,
    ''' only projects whose creator is Offline match. Otherwise it also matches projects created by
    ''' computerID, except the active one. For example, computerID 4 and activeProjectID 9 pick up
    ''' this computer's other unsubmitted projects as well as those of offline computers.
    ''' </summary>
    Public Shared Function QueryStringForAbandoned(computerID As Integer, activeProjectID As Integer) As String

        If activeProjectID = 0 Then
            QueryStringForAbandoned = "SELECT * FROM " +
             "(Projects INNER JOIN Computers ON " + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_CreatingComputerID, False) + " = " _
             + clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Computers", s_ID, False) + ") " _
             + "WHERE (" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) + " = " + CType(ProjectStateEnum.EntryCreated, String) + ") " _
             + "AND (" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Computers", s_State, False) + " = " + CType(clsDPComputer.ComputerStateEnum.Offline, String) + ")"
        Else
            QueryStringForAbandoned = "SELECT * FROM " +
             "(Projects INNER JOIN Computers ON " + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_CreatingComputerID, False) + " = " _
             + clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Computers", s_ID, False) + ") " _
             + "WHERE (" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) + " = " + CType(ProjectStateEnum.EntryCreated, String) + ") " _
             + "AND (((" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_CreatingComputerID, False) + " = " + CType(computerID, String) + ") " _
             + "AND (" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) + " <> " + CType(activeProjectID, String) + ")) " _
             + "OR (" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Computers", s_State, False) + " = " + CType(clsDPComputer.ComputerStateEnum.Offline, String) + "))"
        End If
    End Function

    ''' <summary>
    ''' Unfiltered list of every project row, including Deleted ones.
    ''' </summary>
    Public Shared Function QueryStringForAllProjects() As String
        Return "SELECT * FROM " + Storage_TableNameConst
    End Function

    ''' <summary>
    ''' Selects projects already marked Deleted, whose children and data still have to be removed by
    ''' the storage delete routines.
    ''' </summary>
    Public Shared Function QueryStringForDeletePending() As String
        QueryStringForDeletePending = "SELECT * FROM " + Storage_TableNameConst + " WHERE (" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) + " = " + CType(ProjectStateEnum.Deleted, String) + ")"

    End Function

    ''' <summary>
    ''' Always excludes Deleted (5) and sorts by name. A minimumState other than Unset adds a lower
    ''' bound. With the default Submitted (2), the query returns states 2 to 4, which hides entries
    ''' still at EntryCreated; passing Unset removes the lower bound.
    ''' </summary>
    Public Shared Function QueryStringForDisplay(Optional minimumState As ProjectStateEnum = ProjectStateEnum.Submitted) As String
        QueryStringForDisplay = "SELECT * FROM " + Storage_TableNameConst + " WHERE " _
         + "(" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) + " < " + CType(ProjectStateEnum.Deleted, String) + ")"
        If minimumState <> ProjectStateEnum.Unset Then
            QueryStringForDisplay = QueryStringForDisplay + " AND (" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) + " >= " + CType(minimumState, String) + ")"
        End If
        QueryStringForDisplay = QueryStringForDisplay + " ORDER BY " + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False)
    End Function

    ''' <summary>
    ''' Single project by primary key; the ID is embedded as text, and no other filter is applied,
    ''' so Deleted projects are also found.
    ''' </summary>
    Public Shared Function QueryStringForID(id As Integer) As String
        QueryStringForID = "SELECT * FROM " + Storage_TableNameConst + " WHERE " + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) + " = " + CType(id, String)
    End Function

    ''' <summary>
    ''' Every project not in the Deleted state, with no lower bound, so EntryCreated projects are
    ''' included, unlike in QueryStringForDisplay.
    ''' </summary>
    Public Shared Function QueryStringForUndeletedProjects() As String
        QueryStringForUndeletedProjects = "SELECT * FROM " + Storage_TableNameConst + " WHERE " _
         + "(" + clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) + " <> " + CType(ProjectStateEnum.Deleted, String) + ")"
    End Function

End Class
