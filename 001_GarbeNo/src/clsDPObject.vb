Imports System.Reflection
''' <summary>
''' Base for stored objects. It tracks the database identifier, validity, record-lock state and
''' whether a copy is running, and uses CopyReasonEnum to decide which fields a copy carries over.
''' </summary>
Friend MustInherit Class clsDPObject

    ''' <summary>
    ''' Values come from position (Client = 0). Inserting an entry shifts every later value and
    ''' OnePastEnd.
    ''' </summary>
    Public Enum ObjectClassIDEnum
        Client
        DatabaseSemaphore
        Experiment
        ExperimentAction
        ExperimentColumn
        ExperimentColumnStatistics
        ExperimentColumnStatisticsCovariance
        ExperimentColumnStatisticsDistribution
        ExperimentColumnStatisticsPercentile
        ExperimentColumnStatisticsSample
        ExternalDataSource
        InputColumn
        Message
        Model
        ModelInputs
        ModelStatistics
        ModelStatisticsConfusion
        ModelWeights
        NeuralModelContribution
        NeuralOutputContribution
        NeuralPotential
        Project
        ProjectColumn
        ProjectColumnDistribution
        ProjectDataSource
        ProcessingDefinition
        ProcessingDefinitionParameter
        ProcessingDefinitionParameterEnumValue
        ProcessingList
        ProcessingListItem
        ProcessingListItemParameter
        ProcessingTreeNode
        ProductionColumn
        ProductionColumnInput
        ProductionColumnParameter
        ProductionColumnWeights
        ProductionDefinition
        ProductionOutput
        Task
        TaskColumn
        TaskParameter
        TaskWeights
        TrainingSet
        [User]
        WorkUnit
        WorkUnitParameter
        [OnePastEnd]
    End Enum

    ''' <summary>
    ''' The numeric order is relied on. CopyReason_CopyID and CopyReason_CopyOwnershipIDs compare
    ''' against the __Division__ markers, so moving or renumbering a member changes what a copy
    ''' carries over.
    ''' </summary>
    Public Enum CopyReasonEnum
        Unset = 0
        ' overwrite / write to database entry: no overwrite of object source identification from seed
        '     (normal read from database is CopyDatabaseEntryBackToSeed; create new database entry is CreateDatabaseEntryFromSeed
        CopyDatabaseEntryBackToSeed = 1     ' use for write to database entry, following edit in memory (also returns back to caller)
        '        (GO BACK) ' not synched or checked out
        ' copy: just copying down the tree; overwrite seed
        MakeBackupCopy = 2     ' copy current values into backup copy
        '       (unchanged values - do not update database entry) ' not synched or checked out
        RestoreBackupCopy = 3     ' restore values from backup copy; overwrite seed
        '       (current values are unchanged - do not update database entry) ' not synched or checked out
        ' copy: upwards or across relationship; overwrite seed
        __Division__LessThanCopiesID = 4        ' use this to check that this value is less than this one to indicate full copy of all ID fields
        ''' <summary>
        ''' Values 5 and 6 lie above the CopiesID marker and below the CopiesOwnerID marker, so they
        ''' copy ownership IDs but not the object's own ID.
        ''' </summary>
        CreateDatabaseEntryFromSeed = 5     ' create a new database entry; overwrite seed
        UpdateDatabaseEntryFromSeed = 6     ' use this if within database update even though new entry was created (means "overwrite seed")
        ' copy: down the tree; but with "ownerID" like reference to copy source
        __Division__LessThanCopiesOwnerID = 7        ' use this to check that this value is less than this one to indicate full copy of all objects existing in ownerID structures
        '        (GO BACK) ' not synched or checked out
        ' copy: ..and just fills in non-ID fields (ObjectLists)
        __Division__LessThanHasSameID_NoOverwrite = 8        ' use this to check that this value is less than this one to indicate full copy of all non-ID fields
        ''' <summary>
        ''' Values 9 and 10 lie above every marker, so neither test copies IDs for them.
        ''' </summary>
        CreateSeedFromSibling = 9
        CopyValuesBetweenSiblings = 10
    End Enum

    ''' <summary>
    ''' Equals Integer.MaxValue.
    ''' </summary>
    Protected Const ID_NOT_RETRIEVED As Integer = &H7FFFFFFF
    Protected Const RECORDLOCK_MAXATTEMPTS_GET As Integer = 100
    Protected Const RECORDLOCK_MAXATTEMPTS_ZERO As Integer = 10 ' Because this should not happen in the interim - 0 is the default value in the database
    Protected Const RECORDLOCK_MAXATTEMPTS_RELEASE As Integer = 100

    Protected Const INDEX_PRIMARYKEY As Integer = 0
    Protected Const INDEX_RECORDLOCK As Integer = 100

    Protected m_ID As Integer
    Protected m_DeferAddToDatabase As Boolean
    Protected m_IsValid As Boolean
    Protected m_RecordLockDepth As Integer
    Protected m_RecordLockThreadID As Integer
    Protected m_InitializedFromParent As Boolean
    Protected m_CopyIsInProgress As Boolean

    Public Const s_ID As String = "ID"
    Public Const s_UpdateThreadID As String = "UpdateThreadID"

    ''' <summary>
    ''' Clear is MustOverride, so the derived override runs before derived field initializers and
    ''' constructors. The flag is set after Clear so that a Clear which resets it, as Clear_Object
    ''' does, cannot discard the argument.
    ''' </summary>
    Public Sub New(Optional ByVal deferAddToDatabase As Boolean = False)
        Clear()
        Me.m_DeferAddToDatabase = deferAddToDatabase
    End Sub

    ''' <summary>
    ''' Resets the base state: ID 0, valid, no copy in progress, no record lock. Always returns
    ''' True.
    ''' </summary>
    Public Function Clear_Object() As Boolean

        Dim returnValue As Boolean

        returnValue = True

        m_ID = 0

        m_DeferAddToDatabase = False
        m_IsValid = True
        m_InitializedFromParent = False
        m_CopyIsInProgress = False
        m_RecordLockDepth = 0
        m_RecordLockThreadID = 0

        Clear_Object = returnValue

    End Function

    ''' <summary>
    ''' Only CopyDatabaseEntryBackToSeed takes the ID from the source; every other reason leaves
    ''' m_ID unchanged. ID is Long, so CInt throws if it exceeds the Integer range. Returns True
    ''' unless an exception is thrown.
    ''' </summary>
    Public Function Copy_Object(ByRef copyObject As clsDPObject, ByVal copyReason As CopyReasonEnum) As Boolean
        Dim returnValue As Boolean
        Dim failReason As String

        returnValue = True
        failReason = ""

        Select Case copyReason
            Case clsDPObject.CopyReasonEnum.CopyDatabaseEntryBackToSeed
                Me.m_ID = CInt(copyObject.ID)
        End Select
        ' Reporting runs on success as well; GenerateFailMessage receives the result and decides.
        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod(), failReason)

        Copy_Object = returnValue
    End Function

    ''' <summary>
    ''' Ends the copy begun by a successful Copy_StartCopy. Returns False if no copy is in progress.
    ''' </summary>
    Public Function Copy_EndCopy(ByVal copyObject As clsDPObject) As Boolean

        Dim returnValue As Boolean

        returnValue = True
        If Me.m_CopyIsInProgress Then
            m_CopyIsInProgress = False
        Else
            returnValue = False
        End If
        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod())

        Copy_EndCopy = returnValue

    End Function

    Public Function Copy_StartCopy(ByVal copyObject As clsDPObject, ByVal copyReason As CopyReasonEnum) As Boolean
        Dim returnValue As Boolean
        Dim failReason As String
        Dim ex As Exception

        returnValue = True
        failReason = ""

        ' The flag is set before Copy_Object so that a nested start on the same object fails
        ' instead of re-entering.
        If Not Me.m_CopyIsInProgress Then
            Me.m_CopyIsInProgress = True
            Try
                returnValue = Me.Copy_Object(copyObject, copyReason)
            Catch ex
                returnValue = False
                failReason = clsDPMessage.GenerateExceptionMessageText(ex, MethodBase.GetCurrentMethod())
            End Try
            ' On failure the flag is cleared so the object is not left locked against later
            ' copies. On success it stays set until Copy_EndCopy.
            If Not returnValue Then
                Me.m_CopyIsInProgress = False
                If failReason = "" Then failReason = "Copy_Object failed."
            End If
        Else
            returnValue = False
            failReason = "Copy already in progress."
        End If
        ' Runs outside the Try, so a Nothing copyObject throws here even after a caught failure.
        ' The enum is appended as its number, e.g. " Reason #5".
        Me.GenerateFailMessage(returnValue, MethodBase.GetCurrentMethod(), failReason & " Reason #" & copyReason & ", Source: " & copyObject.ReportString())

        Copy_StartCopy = returnValue

    End Function

    Public Function GenerateMessage(ByVal text As String, Optional ByVal severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error, Optional ByVal addSource As Boolean = True) As Boolean

        Dim returnValue As Boolean
        Dim ex As Exception

        returnValue = True

        Try

        Catch ex

            returnValue = False

        End Try

        GenerateMessage = returnValue

    End Function


    Public Function InitializedFromParent() As Boolean
        InitializedFromParent = m_InitializedFromParent
    End Function

    Public Overridable Function ReleaseResources() As Boolean

        Dim returnValue As Boolean

        returnValue = True

        ReleaseResources = returnValue

    End Function

    MustOverride Function Clear() As Boolean
    MustOverride ReadOnly Property Object_ClassID() As ObjectClassIDEnum
    MustOverride ReadOnly Property Object_ClassName() As String
    MustOverride ReadOnly Property Object_ClassFriendlyName() As String
    Public Overridable ReadOnly Property Object_MessageSourceRequired() As Boolean
        Get
            Object_MessageSourceRequired = True
        End Get
    End Property
    MustOverride ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
    ''' <summary>
    ''' The base returns OLE Automation date 0. Classes with an alternate time stamp override this.
    ''' </summary>
    Public Overridable ReadOnly Property Object_MessageAlternateTimeStamp() As Date
        Get
            Object_MessageAlternateTimeStamp = Date.FromOADate(0)
        End Get
    End Property
    Protected Overridable ReadOnly Property DoDirectSQLForInserts() As Boolean
        Get
            DoDirectSQLForInserts = False
        End Get
    End Property

    ''' <summary>
    ''' Stored as Integer and widened to Long, so the value never leaves the Integer range.
    ''' </summary>
    ReadOnly Property ID() As Long
        Get
            ID = m_ID
        End Get
    End Property

    Overridable ReadOnly Property IsConsideredActiveForList() As Boolean
        Get
            IsConsideredActiveForList = True
        End Get
    End Property

    Overridable ReadOnly Property IsConsideredActiveForListActions() As Boolean
        Get
            IsConsideredActiveForListActions = True
        End Get
    End Property

    MustOverride ReadOnly Property ReportString() As String

    ReadOnly Property IsCopyInProgress() As Boolean
        Get
            IsCopyInProgress = m_CopyIsInProgress
        End Get
    End Property

    Overridable ReadOnly Property IsValid() As Boolean
        Get
            IsValid = m_IsValid
        End Get
    End Property

    ''' <summary>
    ''' The base does nothing. Callers invoke this on success too, so overrides must check success
    ''' before reporting.
    ''' </summary>
    Public Overridable Sub GenerateFailMessage(ByVal success As Boolean, ByVal methodBase As Reflection.MethodBase, Optional ByVal note As String = "", Optional ByVal subclassName As String = "")
    End Sub

    Public Overridable Sub GenerateFailMessage(ByVal success As Boolean, ByVal methodName As String, Optional ByVal note As String = "", Optional ByVal subclassName As String = "")
    End Sub

    ''' <summary>
    ''' True for Unset through RestoreBackupCopy (0 to 3).
    ''' </summary>
    Public Shared Function CopyReason_CopyID(ByVal copyReason As CopyReasonEnum) As Boolean
        CopyReason_CopyID = copyReason < clsDPObject.CopyReasonEnum.__Division__LessThanCopiesID
    End Function
    ''' <summary>
    ''' True for every reason below 7, i.e. 0 to 6, including Create/UpdateDatabaseEntryFromSeed.
    ''' </summary>
    Public Shared Function CopyReason_CopyOwnershipIDs(ByVal copyReason As CopyReasonEnum) As Boolean
        CopyReason_CopyOwnershipIDs = copyReason < clsDPObject.CopyReasonEnum.__Division__LessThanCopiesOwnerID
    End Function

End Class
