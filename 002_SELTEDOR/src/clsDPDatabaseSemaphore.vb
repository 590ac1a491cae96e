' Maps one row of the Semaphores table to a named semaphore record: the computer and thread that
' hold it, when the hold began, and for how many minutes it lasts. Storage_Reload_ClassSpecific
' and Storage_Write_ClassSpecific copy the five fields between the members and a dataset wrapper,
' using the shared s_ key constants. Storage_VerifyTable_ClassSpecific and
' Storage_VerifyIndices_ClassSpecific keep the table's columns, and an index on Name, in step with
' those same keys. IsHeldOnAnotherThreadOrComputer reads the loaded fields against database time
' to decide whether someone else's hold is still live. The shared query builders select either
' every row or the row for one name.
Option Strict Off
Option Explicit On

Friend Class clsDPDatabaseSemaphore

    Inherits clsDPObject

    '*************************
    '* Shared Constants      *
    '*************************

    Public Enum SemaphoreWaitTypeEnum
        NoWait = 0
        WaitUnlessStopped = 1
        WaitIgnoreStop = 2
    End Enum

    Public Enum SemaphoreErrorReportingEnum
        ReportAll = 0
        IgnoreFailWithCompetition = 1
        ReportNone = 2
    End Enum

    '*************************
    '* Constants             *
    '*************************

    Public Const Object_ClassNameConst As String = "clsDPDatabaseSemaphore"
    Public Const Object_ClassFriendlyNameConst As String = "Database Semaphore"
    Public Const Storage_TableNameConst As String = "Semaphores"

    Public Const DEFAULT_MAXWAIT_MINUTES As Short = 1S
    Public Const THREAD_EXTRATIME_MINUTES As Short = 3S

    ''' <summary>
    ''' Each of these strings is a value for the Name column, so it can be passed to
    ''' QueryStringForSemaphoreName to fetch that semaphore's row.
    ''' </summary>
    Public Const SEMAPHORE_DATABASE_VERSION_CHECK As String = "Database Version Check"
    Public Const SEMAPHORE_AUTOPROMOTEMODEL As String = "AutopromoteModel"
    Public Const SEMAPHORE_CALCULATEPOTENTIALS As String = "CalculatePotentials"
    Public Const SEMAPHORE_COVARIANCE As String = "Covariance"
    Public Const SEMAPHORE_DELETEOBJECTS As String = "DeleteObjects"
    Public Const SEMAPHORE_GARBAGECOLLECTION As String = "GarbageCollection"
    Public Const SEMAPHORE_MAINTENANCE As String = "Maintenance"
    Public Const SEMAPHORE_TASKGENERATION As String = "GenerateTasks"
    Public Const SEMAPHORE_TASKEVOLUTION As String = "EvolveTasks"
    Public Const SEMAPHORE_MONITORALERTS As String = "MonitorAlerts"
    Public Const SEMAPHORE_OBTAINDATACLEANING As String = "ObtainDataCleaning"
    Public Const SEMAPHORE_OBTAINDATAROUTING As String = "ObtainDataRouting"
    Public Const SEMAPHORE_OBTAINWORKUNIT As String = "ObtainWorkUnit"
    Public Const SEMAPHORE_UPDATEPROCESSING As String = "UpdateProcessing"
    Public Const SEMAPHORE_UPDATESCORES As String = "UpdateScores"

    '*************************
    '* Member Variables      *
    '*************************

    Protected m_Name As String
    ''' <summary>
    ''' Zero means nobody holds the semaphore; IsHeldOnAnotherThreadOrComputer returns False at once
    ''' in that case, whatever the other fields say.
    ''' </summary>
    Protected m_HeldByComputerID As Integer
    Protected m_HeldByThreadID As Integer
    ''' <summary>
    ''' Together with m_MaximumMinutes this sets when a hold lapses: HeldSince plus MaximumMinutes
    ''' times 60 seconds.
    ''' </summary>
    Protected m_HeldSince As Date
    ''' <summary>
    ''' Declared Long here, but Storage_VerifyTable_ClassSpecific verifies its column as an integer
    ''' column.
    ''' </summary>
    Protected m_MaximumMinutes As Long

    '*************************
    '* Storage Keys          *
    '*************************

    Public Const s_Name As String = "Name"
    Public Const s_HeldByComputerID As String = "HeldByComputerID"
    Public Const s_HeldByThreadID As String = "HeldByThreadID"
    Public Const s_HeldSince As String = "HeldSince"
    Public Const s_MaximumMinutes As String = "MaximumMinutes"

    '**************************
    '* Standard Constructors  *
    '**************************

    Public Sub New()

        MyBase.New(False)

    End Sub

    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)

        MyBase.New(False)

        'Create a new instance
        Storage_Reload(dataWrapper, "")

    End Sub

    '*****************************
    '* Standard Public Functions *
    '*****************************

    Public Overrides Function Clear() As Boolean

        Dim success As Boolean

        success = MyBase.Clear_Object()

        'Clear member variables
        m_Name = ""
        m_HeldByComputerID = 0
        m_HeldByThreadID = 0
        ' The OLE Automation zero date falls in 1899, so a cleared record's HeldSince lies far in
        ' the past.
        m_HeldSince = Date.FromOADate(0)
        m_MaximumMinutes = 0

        Return success

    End Function

    Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.DatabaseSemaphore
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassName() As String
        Get
            Object_ClassName = Object_ClassNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_ClassFriendlyName() As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property

    Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
        Get
            Object_MessageSourceText = m_Name

            If includeTypeForEmail = True Then Object_MessageSourceText = "Database Semaphore: " & Object_MessageSourceText
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the record is free (computer ID 0), or held by this thread ID on this
    ''' computer. Otherwise it is True only while the hold has not lapsed.
    ''' </summary>
    Public ReadOnly Property IsHeldOnAnotherThreadOrComputer(ByVal myComputerID As Integer, ByVal myThreadID As Integer) As Boolean
        Get
            'See if the semaphore is being held on another thread/computer ( if not being held, returned value is false )
            If m_HeldByComputerID = 0 OrElse (m_HeldByComputerID = myComputerID AndAlso m_HeldByThreadID = myThreadID) Then
                Return False
            Else
                ' Held by someone else, so the hold counts only until it lapses. For example,
                ' HeldSince 10:00 with MaximumMinutes 3 gives 10:03:00. A database time of
                ' 10:02:59 returns True, and exactly 10:03:00 returns False because the comparison
                ' is strict.
                Return (g_DBAccess.GetDatabaseTime(Nothing, False) < m_HeldSince.AddSeconds(m_MaximumMinutes * 60))
            End If
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    '****************************
    '* Storage Implementation   *
    '****************************

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Dim success As Boolean

        success = True

        ' With Option Strict Off, these assignments convert the wrapper's values implicitly; only
        ' HeldSince is converted explicitly with CDate.
        m_Name = dataWrapper.Value(s_Name)

        m_HeldByComputerID = dataWrapper.Value(s_HeldByComputerID)
        m_HeldByThreadID = dataWrapper.Value(s_HeldByThreadID)
        m_HeldSince = CDate(dataWrapper.Value(s_HeldSince))

        m_MaximumMinutes = dataWrapper.Value(s_MaximumMinutes)

        Return success

    End Function

    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property

	Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

		Dim success As Boolean = True 

		' Indexes the Name column, the one QueryStringForSemaphoreName filters on.
		modDPDatabase.Database_VerifyIndexWithCheck(success, 0, Storage_TableName, connection, errorMessage, s_Name) 

		Return success 
	End Function
	
	Protected Overrides Function Storage_VerifyIndices_ExcludeIDField() As Boolean
		
		Return True 
		
	End Function
	
	
    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

        ' The width of 255 matches the limit passed to SetStringValue in
        ' Storage_Write_ClassSpecific, so the two should be changed together.
        Storage_VerifyColumn_String(success, connection, s_Name, 255, errorMessage, tableChanged)

        Storage_VerifyColumn_Integer(success, connection, s_HeldByComputerID, errorMessage, tableChanged)

        Storage_VerifyColumn_Integer(success, connection, s_HeldByThreadID, errorMessage, tableChanged)

        Storage_VerifyColumn_Date(success, connection, s_HeldSince, errorMessage, tableChanged)

        Storage_VerifyColumn_Integer(success, connection, s_MaximumMinutes, errorMessage, tableChanged)

    End Sub

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

        Dim success As Boolean

        success = True

        ' Uses the same 255 length as the Name column verified in
        ' Storage_VerifyTable_ClassSpecific.
        dataWrapper.SetStringValue(s_Name, m_Name, 255)

        ' Writes the same keys that Storage_Reload_ClassSpecific reads, so a write followed by a
        ' reload gives back the same five values.
        dataWrapper.Value(s_HeldByComputerID) = m_HeldByComputerID
        dataWrapper.Value(s_HeldByThreadID) = m_HeldByThreadID
        dataWrapper.Value(s_HeldSince) = m_HeldSince

        dataWrapper.Value(s_MaximumMinutes) = m_MaximumMinutes

        Return success

    End Function

    '*************************
    '* Support Functions     *
    '*************************

    Public Shared Function QueryStringForAllSemaphores() As String

        ' Returns every row with no filter or ordering, one per semaphore name.
        Return "SELECT * FROM " & Storage_TableNameConst

    End Function

    ''' <summary>
    ''' Single quotes in the name are doubled, so that the value stays inside its SQL string
    ''' literal. For example, Bob's Lock becomes WHERE (column = 'Bob''s Lock'), where the column
    ''' text comes from ConstructColumnNameForQuery.
    ''' </summary>
    Public Shared Function QueryStringForSemaphoreName(ByVal semaphoreName As String) As String
        'Builds a SQL text query for the semaphore with the given name

        Return "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Name, False) & " = '" & Replace(semaphoreName, "'", "''") & "')"

    End Function

End Class
