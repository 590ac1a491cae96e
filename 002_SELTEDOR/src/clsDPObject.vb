''' <summary>
''' Provides the abstract base for objects stored as one row in a database table keyed by an integer
''' ID. It holds the shared logic for writing, reloading, deleting, checking the schema, bracketing
''' copies, sending messages and locking rows between cooperating threads. Derived classes supply
''' the table name, class identity and hooks such as Storage_Write_ClassSpecific,
''' Storage_Reload_ClassSpecific and Storage_VerifyTable_ClassSpecific, and the public methods call
''' these at fixed points. m_ID drives persistence: zero or negative means no row yet, so
''' Storage_Write inserts and reads the new ID back, while a positive ID selects the row to update,
''' refresh, lock or delete. Record locking stores a computer-thread identifier in the row's
''' UpdateThreadID column and counts nested holds in m_RecordLockDepth, so each successful lock
''' request needs a matching release.
''' </summary>
Friend MustInherit Class clsDPObject

    '------------------------------------------------------------------------------------------------------------------------------------
    '   clsDPObject
    '
    '   Base class for all project data and process objects.
    '------------------------------------------------------------------------------------------------------------------------------------

    '------------------------------------------------------------------------------------------------------------------------------------
    Public Enum ObjectClassIDEnum As Integer

        '   New classes added to the end of this list

        Client
        ''' <summary>
        ''' Values are implicit and consecutive from zero (Client is 0, this member is 1), so
        ''' inserting or reordering members shifts every later value, including the one
        ''' Storage_Write uses to choose a per-class write semaphore.
        ''' </summary>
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
        User
        WorkUnit
        WorkUnitParameter

        ''' <summary>
        ''' Because members count up from zero, OnePastEnd equals the number of class identifiers
        ''' listed before it; it must stay last when members are appended.
        ''' </summary>
        OnePastEnd

    End Enum

    ''' <summary>
    ''' Members are ordered so that range checks classify a reason: CopyReason_CopyID tests below
    ''' __Division__LessThanCopiesID and CopyReason_CopyOwnershipIDs tests below
    ''' __Division__LessThanCopiesOwnerID, so a new reason must go in the band whose behaviour it
    ''' needs.
    ''' </summary>
    Public Enum CopyReasonEnum As Integer

        ''' <summary>
        ''' Unset is 0 and lies below both divisions, so both shared checks return True for it.
        ''' </summary>
        Unset = 0

        'Assumes CopiesID is true
        CopyDatabaseEntryBackToSeed
        MakeBackupCopy
        RestoreBackupCopy

        ''' <summary>
        ''' This divider has the value 4, so reasons 1 to 3 above it (back to seed, make backup,
        ''' restore backup) make CopyReason_CopyID return True.
        ''' </summary>
        __Division__LessThanCopiesID

        'Assumes CopiesID is false
        CreateDatabaseEntryFromSeed
        UpdateDatabaseEntryFromSeed

        ''' <summary>
        ''' This divider has the value 7: reasons 5 and 6 make CopyReason_CopyID False but
        ''' CopyReason_CopyOwnershipIDs True, for example CreateDatabaseEntryFromSeed (5) is below 7
        ''' but not below 4.
        ''' </summary>
        __Division__LessThanCopiesOwnerID

        'Assumes CopiesOwnerID is false, copySourceID is true
        __Division__LessThanHasSameID_NoOverwrite

        ''' <summary>
        ''' These take the values 9 and 10, after the divider at 8; both shared checks return False
        ''' for them, and no code in this class tests against the divider at 8.
        ''' </summary>
        CreateSeedFromSibling
        CopyValuesBetweenSiblings

    End Enum

    ''' <summary>
    ''' A subscriber gets the message by reference, so it can change the text, and returns whether
    ''' it handled the message; with several subscribers, Invoke returns the last handler's result,
    ''' and that becomes the result of GenerateMessage.
    ''' </summary>
    Public Delegate Function Delegate_MessageGenerated(ByRef message As clsDPMessage, alternateTimeStamp As Date) As Boolean

#Region "Member Variables"

    ''' <summary>
    ''' These column names are shared by the row query, the lock SQL and schema checking: every
    ''' table gets an ID column, and classes that support locking also get UpdateThreadID.
    ''' </summary>
    Public Const s_ID As String = "ID"
    Public Const s_UpdateThreadID As String = "UpdateThreadID"

    '   ID_NOT_RETRIEVED is the ID value when object needs to retrieve its value from database
    Protected Const ID_NOT_RETRIEVED = 2147483647
    ''' <summary>
    ''' Retry limits: a lock request tries up to 100 times and forces on the last try when asked to,
    ''' it stops after 10 set attempts in a row that read back zero, and a release tries up to 100
    ''' times.
    ''' </summary>
    Protected Const RECORDLOCK_MAXATTEMPTS_GET As Integer = 100
    Protected Const RECORDLOCK_MAXATTEMPTS_ZERO As Integer = 10
    Protected Const RECORDLOCK_MAXATTEMPTS_RELEASE As Integer = 100
    ''' <summary>
    ''' Index numbers passed to Database_VerifyIndexWithCheck: one for the primary-key index on ID
    ''' and one for the lock index on ID plus UpdateThreadID.
    ''' </summary>
    Protected Const INDEX_PRIMARYKEY As Integer = 0
    Protected Const INDEX_RECORDLOCK As Integer = 100

    ''' <summary>
    ''' Each instance has its own semaphore, named from Object_ClassName. Derived classes take and
    ''' release it through SemaphoreWaitOne and SemaphoreRelease; the storage methods here do not
    ''' use it.
    ''' </summary>
    Protected m_Object_Semaphore As clsDPSemaphore

    ''' <summary>
    ''' Zero or negative means no row exists yet, so Storage_Write inserts; a positive value selects
    ''' an existing row, and ID_NOT_RETRIEVED blocks writing.
    ''' </summary>
    Protected m_ID As Integer                           ' unique identifier, stored in ID column of appropriate database table 
    ''' <summary>
    ''' HandleChange skips writing while this is True; Storage_Write and Storage_Reload clear it, so
    ''' changes after the first write or reload are saved immediately.
    ''' </summary>
    Protected m_DeferAddToDatabase As Boolean            ' indicate whether or not adding to the database is deferred until the first Storage_Write
    ''' <summary>
    ''' Storage_Add sets this to the result of its write, so a failed add leaves the object invalid.
    ''' </summary>
    Protected m_IsValid As Boolean                       ' indicate whether or not object is valid
    ''' <summary>
    ''' Counts the nested record-lock holds this object has: 0 means the row lock is not held, each
    ''' successful request adds one and each successful release removes one.
    ''' </summary>
    Protected m_RecordLockDepth As Integer
    ''' <summary>
    ''' The process thread (CurrentThreadID) that owns this object's lock sequence. Other threads of
    ''' the process wait in Storage_RequestRecordLockAndRefresh while it is non-zero and not theirs.
    ''' It is cleared once the depth returns to 0; the value stored in the row comes from
    ''' MyComputerThreadID instead.
    ''' </summary>
    Protected m_RecordLockThreadID As Integer
    ''' <summary>
    ''' Clear_Object resets this to False, and InitializedFromParent exposes it.
    ''' </summary>
    Protected m_InitializedFromParent As Boolean
    ''' <summary>
    ''' Prevents nested copies: Copy_StartCopy sets it, and Copy_EndCopy or a failed start clears
    ''' it.
    ''' </summary>
    Protected m_CopyIsInProgress As Boolean

    ''' <summary>
    ''' Multicast delegate built by NotifyOnMessageGenerated; while it is Nothing, messages go to
    ''' Database_AddMessage instead of to subscribers.
    ''' </summary>
    Protected m_Delegate_MessageGenerated As Delegate_MessageGenerated

#End Region


#Region "Initialize"
    '------------------------------------------------------------------------------------------------------------------------------------

    Public Sub New(Optional deferAddToDatabase As Boolean = False)

        ' Object_ClassName and Clear are overridden members called from the base constructor, so
        ' they run before the derived class's own constructor body and field initializers.
        Me.m_Object_Semaphore = New clsDPSemaphore(Me.Object_ClassName & "_Object", 60)
        Me.Clear()

        ' Set after Clear because Clear_Object resets the defer flag to False.
        Me.m_DeferAddToDatabase = deferAddToDatabase

    End Sub

    ''' <summary>
    ''' Called from the constructor. Derived implementations reset their own fields, and
    ''' Clear_Object resets the base fields.
    ''' </summary>
    Public MustOverride Function Clear() As Boolean

    ''' <summary>
    ''' Returns the base state to a fresh, unsaved object: ID 0 (so the next Storage_Write inserts),
    ''' valid, not deferred, no copy in progress and no lock depth or owning thread. Always returns
    ''' True.
    ''' </summary>
    Public Function Clear_Object() As Boolean

        Dim rVal As Boolean = True

        Me.m_ID = 0
        Me.m_DeferAddToDatabase = False
        Me.m_IsValid = True
        Me.m_InitializedFromParent = False
        Me.m_CopyIsInProgress = False
        Me.m_RecordLockDepth = 0
        Me.m_RecordLockThreadID = 0

        Return rVal

    End Function

    ''' <summary>
    ''' Base step of a copy: only CopyDatabaseEntryBackToSeed takes the source's ID, and every other
    ''' reason leaves m_ID unchanged. errorMessage is never filled in, so this step always returns
    ''' True.
    ''' </summary>
    Public Function Copy_Object(ByRef copyObject As clsDPObject, copyReason As CopyReasonEnum) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        If copyReason = CopyReasonEnum.CopyDatabaseEntryBackToSeed Then
            Me.m_ID = copyObject.ID
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage)
        Return success

    End Function

    ''' <summary>
    ''' Closes the copy bracket opened by Copy_StartCopy. Calling it when no copy is in progress
    ''' returns False and sends a failure message.
    ''' </summary>
    Public Function Copy_EndCopy(copyObject As clsDPObject) As Boolean

        Dim success As Boolean = True

        If (Me.m_CopyIsInProgress) Then

            Me.m_CopyIsInProgress = False
        Else

            success = False
        End If

        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod)
        Return success

    End Function

    ''' <summary>
    ''' Opens a copy bracket and runs Copy_Object inside it. On failure or exception the bracket is
    ''' closed again, so only a successful start needs a matching Copy_EndCopy. A second start
    ''' before the end fails with "Copy already in progress."
    ''' </summary>
    Public Function Copy_StartCopy(copyObject As clsDPObject, copyReason As CopyReasonEnum) As Boolean

        Dim success As Boolean = True
        Dim errorMessage As String = ""

        If Not Me.m_CopyIsInProgress Then

            Me.m_CopyIsInProgress = True

            Try
                success = Copy_Object(copyObject, copyReason)
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)
            End Try

            ' When the copy failed without an exception the message would be empty, so a generic
            ' reason is filled in before reporting.
            If Not success Then

                Me.m_CopyIsInProgress = False
                If errorMessage = "" Then errorMessage = "Copy_Object failed."

            End If
        Else

            success = False
            errorMessage = "Copy already in progress."

        End If

        ' copyObject must not be Nothing, because its source text is read here on every path, even
        ' though the message is only sent when the start failed; the reason number is included as
        ' an integer.
        GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod, errorMessage & " Reason #" & copyReason & ", Source: " & copyObject.Object_MessageSourceText)

        Return success

    End Function

    ''' <summary>
    ''' Wraps the text in a clsDPMessage and routes it through HandleMessageGenerated_AddSource.
    ''' With addSource (the default) the object's source text is added first. Returns False if
    ''' building or delivering the message throws, or if the handler or database call reports
    ''' failure.
    ''' </summary>
    Public Function GenerateMessage(text As String, Optional severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error, Optional addSource As Boolean = True) As Boolean

        Dim success As Boolean = True
        Dim message As clsDPMessage

        Try
            message = New clsDPMessage(text, severity, True, Nothing)
            success = Me.HandleMessageGenerated_AddSource(message, addSource)
        Catch ex As Exception
            success = False
        End Try

        Return success

    End Function

    Public Function InitializedFromParent() As Boolean

        Return Me.m_InitializedFromParent

    End Function

    ''' <summary>
    ''' Adds or removes a subscriber on the multicast delegate. Adding the same handler twice makes
    ''' it run twice. Removing takes out one occurrence, and removing the last handler leaves the
    ''' field Nothing, which sends messages to the database again.
    ''' </summary>
    Public Sub NotifyOnMessageGenerated(value As Delegate_MessageGenerated, Optional removeNotification As Boolean = False)

        If (removeNotification) Then
            Me.m_Delegate_MessageGenerated = CType([Delegate].Remove(Me.m_Delegate_MessageGenerated, value), Delegate_MessageGenerated)
        ElseIf (Me.m_Delegate_MessageGenerated Is Nothing) Then
            Me.m_Delegate_MessageGenerated = value
        Else
            Me.m_Delegate_MessageGenerated = CType([Delegate].Combine(Me.m_Delegate_MessageGenerated, value), Delegate_MessageGenerated)
        End If

    End Sub

    ''' <summary>
    ''' Base check before the object is released: it sends a message and returns False while any
    ''' record lock depth remains, and it does not release the lock itself.
    ''' </summary>
    Public Overridable Function ReleaseResources() As Boolean

        Dim success As Boolean = True

        If (Me.m_RecordLockDepth > 0) Then
            GenerateMessage("Release resources requested with record lock depth " & Me.m_RecordLockDepth, clsDPMessage.MessageSeverity.Severity_Debug_Error)
            success = False
        End If

        Return success

    End Function

#End Region

#Region "Properties"
    ''' <summary>
    ''' Returned as Long although the field is an Integer.
    ''' </summary>
    Public ReadOnly Property ID As Long

        Get
            Return Me.m_ID
        End Get

    End Property

    Public MustOverride ReadOnly Property Object_ClassID As ObjectClassIDEnum

    Public MustOverride ReadOnly Property Object_ClassName As String

    Public MustOverride ReadOnly Property Object_ClassFriendlyName As String

    'Date and time passed as the alternate time stamp for messages generated by this class
    Public Overridable ReadOnly Property Object_MessageAlternateTimeStamp As Date
        Get
            ' By default the alternate time stamp is the OLE Automation zero date; overriding
            ' classes return another value, and it is passed to each delegate subscriber with the
            ' message.
            Return Date.FromOADate(0)
        End Get
    End Property

    ''' <summary>
    ''' HandleMessageGenerated reads this to decide whether to add this object's source text to
    ''' messages it forwards.
    ''' </summary>
    Public Overridable ReadOnly Property Object_MessageSourceRequired As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Source text for messages; an empty result turns off both adding and removing source
    ''' information on messages.
    ''' </summary>
    Public MustOverride ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String

    ''' <summary>
    ''' When True, Storage_Write inserts new records through Storage_Write_DoDirectSQLInsert instead
    ''' of a data-set wrapper. The base version of that method returns False, so turning this on
    ''' also requires overriding it.
    ''' </summary>
    Protected Overridable ReadOnly Property DoDirectSQLForInserts() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Passed to the semaphore usage report in ReportSemaphoreUsage.
    ''' </summary>
    Public MustOverride ReadOnly Property ReportString As String

    Public Overridable ReadOnly Property IsConsideredActiveForList() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsConsideredActiveForListActions() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property IsCopyInProgress As Boolean
        Get
            Return Me.m_CopyIsInProgress
        End Get
    End Property

    Public Overridable ReadOnly Property IsValid As Boolean
        Get
            Return Me.m_IsValid
        End Get
    End Property

    Public MustOverride ReadOnly Property Storage_TableName() As String
#End Region

#Region "Storage and Threading Methods"
    '----------------------------------------------------------------------------
    Public Function HandleChange(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Writes the object and then runs the class-specific change hook, but only when adding is
        ' not deferred and the ID is not zero. Otherwise it does nothing and returns True, so
        ' changes to an unsaved object wait for an explicit write.
        Dim rVal As Boolean = True
        Dim errorMessage As String = ""


        If (Not Me.m_DeferAddToDatabase AndAlso Me.m_ID <> 0) Then

            ' The class hook runs only after a successful write; a write failure skips it and
            ' reports the write error.
            If (Not Me.Storage_Write(connection, errorMessage:=errorMessage)) Then
                rVal = False
                errorMessage = "Storage_Write failed: " & errorMessage
            ElseIf (Not Me.HandleChange_ClassSpecific(connection)) Then
                rVal = False
                errorMessage = "HandleChange_ClassSpecific failed."
            End If

        End If

        ' Reports only on failure, and passes the table name as the subclass name.
        GenerateFailMessage(rVal, "HandleChange", errorMessage, Storage_TableName)

        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Protected Overridable Function HandleChange_ClassSpecific(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Return True
    End Function

    '----------------------------------------------------------------------------
    Protected Sub HandleEmptyDelegate(delegateName As String, Optional local As Boolean = False)

        ' Sent through General_GenerateMessage rather than GenerateMessage, so it bypasses this
        ' object's delegate and source prefix.
        General_GenerateMessage("Nothing listening to " & Me.Object_ClassName & ".Delegate_" & delegateName, clsDPMessage.MessageSeverity.Severity_Debug_Error, Nothing)

    End Sub

    ''' <summary>
    ''' clsDPMessage formats the exception text, which is sent at debug-error severity with the
    ''' source added.
    ''' </summary>
    Public Overridable Sub GenerateExceptionMessage(ex As Exception, Optional methodBase As System.Reflection.MethodBase = Nothing, Optional duringAction As String = "", Optional subclassName As String = "")

        GenerateMessage(clsDPMessage.GenerateExceptionMessageText(ex, methodBase, duringAction, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error)

    End Sub

    ''' <summary>
    ''' Returns the formatted exception text without sending any message.
    ''' </summary>
    Public Overridable Function GenerateExceptionMessageTextForChild(ex As Exception, Optional methodBase As System.Reflection.MethodBase = Nothing, Optional duringAction As String = "", Optional subclassName As String = "") As String

        Dim generatedMessage As String

        generatedMessage = clsDPMessage.GenerateExceptionMessageText(ex, methodBase, duringAction, subclassName)

        Return generatedMessage

    End Function

    Public Overridable Sub GenerateFailMessage(success As Boolean, methodBase As System.Reflection.MethodBase, Optional note As String = "", Optional subclassName As String = "")

        ' Silent on success, and whenever Status_StopImmediately returns True.
        If (Not success) AndAlso Not Status_StopImmediately() Then GenerateMessage(clsDPMessage.GenerateFailMessageText(methodBase, note, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error)

    End Sub

    Public Overridable Sub GenerateFailMessage(success As Boolean, methodName As String, Optional note As String = "", Optional subclassName As String = "")

        ' Same as the overload above, for callers that pass the method name as a string.
        If (Not success) AndAlso Not Status_StopImmediately() Then GenerateMessage(clsDPMessage.GenerateFailMessageText(methodName, note, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error)

    End Sub

    ''' <summary>
    ''' Its signature matches Delegate_MessageGenerated, so it can subscribe to another object's
    ''' messages and forward them with this object's source added when Object_MessageSourceRequired.
    ''' The forwarded time stamp is this object's own Object_MessageAlternateTimeStamp, not the
    ''' incoming one.
    ''' </summary>
    Protected Function HandleMessageGenerated(ByRef message As clsDPMessage, alternateTimeStamp As Date) As Boolean
        Return Me.HandleMessageGenerated_AddSource(message, Me.Object_MessageSourceRequired)
    End Function

    Protected Function HandleMessageGenerated_AddSource(ByRef message As clsDPMessage, addSource As Boolean) As Boolean

        Dim success As Boolean = True

        ' Each object a message passes through can add its own source, so forwarding through a
        ' chain builds a nested source path such as "Outer: Inner: text".
        If (addSource) Then
            Me.HandleMessageGenerated_AddSourceToMessage(message)
        End If

        ' Subscribers take priority over the database; a subscriber's False result becomes the
        ' result of GenerateMessage.
        If (Me.m_Delegate_MessageGenerated IsNot Nothing) Then

            success = Me.m_Delegate_MessageGenerated.Invoke(message, Me.Object_MessageAlternateTimeStamp)

        Else

            success = Database_AddMessage(message, Nothing)

        End If

        Return success

    End Function

    ''' <summary>
    ''' Uses two formats. E-mail severity appends " FOR " and the full source, with type and
    ''' optionally parents. Other severities put the default source text and ": " in front.
    ''' removePreviousSourceInfo first strips one earlier source so it is replaced rather than
    ''' stacked.
    ''' </summary>
    Protected Sub HandleMessageGenerated_AddSourceToMessage(ByRef message As clsDPMessage, Optional removePreviousSourceInfo As Boolean = False, Optional includeParents As Boolean = False)

        If (Me.Object_MessageSourceText <> "") Then

            If (removePreviousSourceInfo) Then
                Me.HandleMessageGenerated_RemoveSourceFromMessage(message)
            End If

            If (message.Severity = clsDPMessage.MessageSeverity.Severity_Email) Then
                Dim sourceText As String = Me.Object_MessageSourceText(False, True, includeParents)
                ' Example: the text "Run failed FOR A" with source "B" becomes "Run failed FOR B ;
                ' A". If the text after " FOR " already equals the source, it is left alone, so
                ' forwarding it again does not repeat it.
                Dim position As Integer = message.Text.IndexOf(" FOR ")

                If (position > -1) Then

                    If (sourceText <> message.Text.Substring(position + 5)) Then
                        message.Text = message.Text.Substring(0, position + 5) & sourceText & " ; " & message.Text.Substring(position + 5)
                    End If

                Else
                    ' With no " FOR " yet, the text "Done" with source "B" becomes "Done FOR B".
                    message.Text &= " FOR " & sourceText
                End If
            Else
                ' Example: "Done" from source "Task 3" becomes "Task 3: Done".
                message.Text = Me.Object_MessageSourceText(, False, False) & ": " & message.Text
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reverses one added source: e-mail text is cut at the first " FOR ", and other text loses
    ''' everything up to and including the first ":". Example: "Task 3: Done" becomes " Done" with
    ''' the space kept, and "A: B: x" loses only "A:".
    ''' </summary>
    Protected Sub HandleMessageGenerated_RemoveSourceFromMessage(ByRef message As clsDPMessage)

        If (Me.Object_MessageSourceText <> "") Then

            Dim position As Integer

            If (message.Severity = clsDPMessage.MessageSeverity.Severity_Email) Then

                position = message.Text.IndexOf(" FOR ")

                If (position > -1) Then
                    message.Text = message.Text.Substring(0, position)
                End If

            Else

                position = message.Text.IndexOf(": ")

                If (position > -1) Then
                    message.Text = message.Text.Substring(position + 1)
                End If

            End If

        End If

    End Sub

    '----------------------------------------------------------------------------
    Public Overridable Function ReportSemaphoreUsage() As String

        ' Reports only while something is waiting on the semaphore; otherwise returns an empty
        ' string.
        If (Me.m_Object_Semaphore.IsWaiting) Then

            Return Me.m_Object_Semaphore.ReportUsage(Me.ReportString)
        End If

        Return ""
    End Function

    Protected Overridable Function SemaphoreHeldByReportString() As String
        Return Me.m_Object_Semaphore.HeldByReportString
    End Function

    ''' <summary>
    ''' By default a failed release is logged at debug-info level and returned as success; pass
    ''' False to get the real result.
    ''' </summary>
    Protected Overridable Function SemaphoreRelease(Optional ignoreSemaphoreError As Boolean = True) As Boolean

        Dim success As Boolean = Me.m_Object_Semaphore.Release

        If (ignoreSemaphoreError AndAlso Not success) Then
            Me.GenerateMessage("Ignoring semaphore release error.", clsDPMessage.MessageSeverity.Severity_Debug_Info)
            success = True
        End If

        Return success

    End Function

    Protected Overridable Function SemaphoreWaitOne(methodBase As System.Reflection.MethodBase) As Boolean
        Return (Me.m_Object_Semaphore.WaitOne(methodBase))
    End Function

    Public Overridable Function Storage_Add(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional ByRef errorMessage As String = "") As Boolean

        '   Called to Add a project object to the database.
        '
        '   Will call the standard implementation of Storage_Write
        Dim rVal As Boolean = True

        ' Refuses an object that already has a positive ID. A zero or negative ID goes to
        ' Storage_Write, which treats it as a new row.
        If (Me.m_ID > 0) Then
            rVal = False
            errorMessage = "Storage_Add called for object with ID."
        Else
            rVal = Me.Storage_Write(connection, errorMessage:=errorMessage)
            ' Validity follows the write result.
            Me.m_IsValid = rVal
        End If

        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Protected Overridable Function Storage_ClassSupportsRecordLocking() As Boolean

        ' A derived class returns True to get the UpdateThreadID column, its index and working
        ' lock methods. With False, both lock methods return True without touching the database.
        Return False

    End Function

    Public Function Storage_Delete(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing) As Boolean

        ' Deletes the children first and then this row by ID. A failed child delete makes the
        ' result False but does not stop the row delete. A stop request from the thread controller
        ' skips the row delete. Status text is cleared at the end.
        Dim rVal As Boolean = True
        Dim sqlString As String

        If (g_DBAccess IsNot Nothing) Then

            Try

                If (threadController IsNot Nothing) Then threadController.SetStatusText("Deleting " & Object_MessageSourceText() & " Children", "")
                rVal = Storage_Delete_Children(errorMessage, connection, threadController)

                If (threadController Is Nothing OrElse Not threadController.StopRequested) Then

                    If (threadController IsNot Nothing) Then threadController.SetStatusText("Deleting " & Object_MessageSourceText() & " Record", "")

                    ' m_ID is left unchanged after the row is deleted.
                    sqlString = "DELETE FROM " & Storage_TableName & " WHERE ID=" & m_ID

                    If (Not g_DBAccess.ExecuteSQL(sqlString, errorMessage, connection)) Then rVal = False

                End If

            Catch ex As Exception

                rVal = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod)

            End Try

            If (threadController IsNot Nothing) Then threadController.SetStatusText("", "")

        Else

            rVal = False
            errorMessage = "Database not available."
        End If

        ' When a stop was requested, no failure message is sent, and the result reflects only the
        ' child delete because the row delete was skipped.
        GenerateFailMessage(rVal OrElse (threadController IsNot Nothing AndAlso threadController.StopRequested), System.Reflection.MethodBase.GetCurrentMethod, errorMessage)
        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Protected Overridable Function Storage_Delete_Children(Optional ByRef errorMessage As String = "", Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional threadController As clsDPThreadController = Nothing) As Boolean

        Return True

    End Function

    '----------------------------------------------------------------------------
    Public Function Storage_IndexFragmentation(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Double

        ' Returns -1 when no database is available; otherwise returns the value
        ' PercentFragmentationOfIndex reports for this table with an empty index name.
        Dim percentFragmentation As Double = -1

        If (g_DBAccess IsNot Nothing) Then

            percentFragmentation = g_DBAccess.PercentFragmentationOfIndex(Me.Storage_TableName, "", connection)

        End If

        Return percentFragmentation

    End Function

    '----------------------------------------------------------------------------
    Public Function Storage_MaintainIndices(ByRef errorMessage As String, Optional autoNumberIDField As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional forceUpdate As Boolean = False) As Boolean

        ' With forceUpdate the indices are checked directly. Otherwise they are reorganized, and
        ' only a failed reorganize falls back to Storage_VerifyIndices, with info-level messages
        ' on the outcome.
        Dim rVal As Boolean = True

        If (g_DBAccess IsNot Nothing) Then

            If forceUpdate Then

                Try
                    If Not Storage_VerifyIndices(errorMessage, connection) Then
                        rVal = False
                        errorMessage = "Storage_VerifyIndices failed."
                    End If
                Catch ex As Exception
                    rVal = False
                    errorMessage = "Exception during Storage_MaintainIndices for " & Me.Storage_TableName & ": " & ex.Message
                End Try
            Else
                Dim rebuildIfNeeded As Boolean = True

                Try
                    If Not g_DBAccess.ReorganizeIndex(Me.Storage_TableName, "ALL", errorMessage, connection) Then
                        rVal = False
                        errorMessage = "ReorganizeIndex failed."
                    End If
                Catch ex As Exception
                    rVal = False
                    errorMessage = "Exception during ReorganizeIndex for " & Me.Storage_TableName & ": " & ex.Message
                End Try

                If Not rVal OrElse errorMessage = "" Then rebuildIfNeeded = False

                If (Not rVal) Then

                    ' errorMessage still holds the reorganize error here; the verify call below
                    ' overwrites it.
                    Me.GenerateMessage("Maintenance encountered error updating indices for " & Me.Storage_TableName & ": " & errorMessage & " - attempting rebuild.", clsDPMessage.MessageSeverity.Severity_Info)

                    Try
                        If Not Storage_VerifyIndices(errorMessage, connection) Then
                            rVal = False
                            errorMessage = "Storage_VerifyIndices failed."
                        End If
                    Catch ex As Exception
                        rVal = False
                        errorMessage = "Exception during Storage_MaintainIndices for " & Me.Storage_TableName & ": " & ex.Message
                    End Try

                    If rVal Then
                        Me.GenerateMessage("Maintenance successfully rebuilt indices for " & Me.Storage_TableName & ".", clsDPMessage.MessageSeverity.Severity_Info)
                    Else
                        If Not Status_StopImmediately() Then Me.GenerateMessage("Maintenance failed to rebuild indices for " & Me.Storage_TableName & ": " & errorMessage)
                    End If

                End If

            End If

        Else

            rVal = False
            errorMessage = "Database not available."

        End If

        GenerateFailMessage(rVal, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, Storage_TableName)

        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Public Overridable Function Storage_Refresh(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        ' Re-reads this object's row by ID and loads it through Storage_Reload. Returns False if
        ' there is no database, the query returns no wrapper, or the reload fails or throws. The
        ' wrapper is closed on every path after it opens.
        Dim rVal As Boolean = True
        Dim dataWrapper As clsDPDataSetWrapper

        If (g_DBAccess IsNot Nothing) Then

            dataWrapper = g_DBAccess.GetDataSetWrapper("SELECT * FROM " & Me.Storage_TableName & " WHERE " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Me.Storage_TableName, s_ID, False) & " = " & Me.ID, connection)

            If (dataWrapper IsNot Nothing) Then

                Try

                    rVal = Storage_Reload(dataWrapper)

                Catch ex As Exception
                    rVal = False
                Finally
                    dataWrapper.Close()
                    dataWrapper = Nothing
                End Try
            Else

                rVal = False

            End If

        Else

            rVal = False

        End If

        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Public Function Storage_Reload(ByRef dataWrapper As clsDPDataSetWrapper, Optional ByRef errorMessage As String = "") As Boolean

        ' Takes the ID from the wrapper's current row, then loads the class fields, then the
        ' children, but only if the fields loaded. Clears the defer flag so later changes are
        ' written immediately. The base Storage_Reload_ClassSpecific returns False, so a reload
        ' succeeds only in classes that override it.
        Dim rVal As Boolean = True

        errorMessage = ""

        Me.m_DeferAddToDatabase = False

        Try

            ' The ID is assigned before the class hook runs, so the hook and the child reload
            ' already see this row's ID.
            Me.m_ID = dataWrapper.Value(s_ID)

            If (Not Storage_Reload_ClassSpecific(dataWrapper, errorMessage)) Then
                rVal = False
                If (errorMessage = "") Then errorMessage = "Storage_Reload_ClassSpecific failed."

            End If

            ' Children load on the same connection the wrapper used.
            If (rVal AndAlso Not Me.Storage_Reload_Children(errorMessage, dataWrapper.Connection)) Then

                rVal = False
                If (errorMessage = "") Then errorMessage = "Storage_Reload_Children failed."

            End If

        Catch ex As Exception
            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, , Storage_TableName)
            rVal = False
        End Try

        GenerateFailMessage(rVal, "Object.Storage_Reload", errorMessage, Storage_TableName)

        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Protected Overridable Function Storage_Reload_Children(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Return True

    End Function

    '----------------------------------------------------------------------------
    Protected Overridable Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean

        Return False

    End Function

    Protected Overridable Function Storage_ReleaseRecordLock(ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean

        Dim errorMessage As String = ""
        Dim success As Boolean = True

        ' This branch is empty: with no ID, or no lock support, there is nothing to release and
        ' the call succeeds.
        If (Me.m_ID <= 0 OrElse Not Storage_ClassSupportsRecordLocking()) Then

        ElseIf (Me.m_RecordLockDepth <= 0) Then

            success = False
            errorMessage = "Called with depth=0."

        Else

            ' Releases one level of record lock. If the row still holds this computer-thread ID, a
            ' depth above 1 is just decremented, and depth 1 writes 0 to UpdateThreadID. If
            ' another holder is in the row, depth above 1 is an error that resets the depth to 0,
            ' while depth 1 counts as released. A read error (-1) is retried.
            Dim saveDepth As Integer = Me.m_RecordLockDepth
            Dim attempt0 As Integer = 0
            Dim accessError As Boolean = False
            Dim lastError As String = ""
            Dim errorVerify As String = ""
            Dim lockThreadID As Integer
            Dim myThreadID As Integer

            Try
                success = False
                ' The loop also stops once the depth falls below its starting value, meaning one
                ' level has been released.
                While (Not success AndAlso attempt0 < RECORDLOCK_MAXATTEMPTS_RELEASE AndAlso Me.m_RecordLockDepth >= saveDepth AndAlso g_DBAccess IsNot Nothing)
                    attempt0 += 1
                    If (errorMessage <> "") Then lastError = errorMessage
                    errorMessage = ""

                    lockThreadID = Storage_GetRecordLockValue(connection, errorVerify)
                    myThreadID = MyComputerThreadID()

                    If (lockThreadID = myThreadID) Then

                        ' Example: depth 3 becomes 2 without touching the database; only the
                        ' outermost release clears the column.
                        If m_RecordLockDepth > 1 Then
                            success = True
                            m_RecordLockDepth -= 1
                        Else

                            If Storage_SetRecordLockValue(0, errorVerify, connection) Then
                                success = True
                                m_RecordLockDepth = 0
                            Else
                                success = False
                                errorMessage &= "SetRecordLockValue failed: " & errorVerify
                            End If
                        End If

                    ElseIf (lockThreadID = -1) Then 'Access error

                        success = False
                        errorMessage &= "Failed to access lock: " & errorVerify
                        ' Only the first access error sleeps for 0.5 via General_Status_Sleep;
                        ' later ones go to the random backoff below.
                        If (Not accessError) Then
                            General_Status_Sleep(0.5, , , , connection)
                            accessError = True
                        End If

                    ElseIf (m_RecordLockDepth > 1) Then

                        success = False
                        errorMessage = "Depth=" & Me.m_RecordLockDepth & ", CurrentID=" & lockThreadID & ", MyID=" & MyComputerThreadID()
                        ' Another holder owns the row while nested holds remain. The depth is
                        ' forced to 0 and the call fails, and the loop ends because the depth
                        ' dropped below its starting value.
                        m_RecordLockDepth = 0

                    Else

                        ' The row was already taken over by another holder at depth 1. This counts
                        ' as released without writing, so the other holder's value stays in the
                        ' column.
                        success = True
                        m_RecordLockDepth = 0
                    End If


                    ' The in-process owner is cleared only by the thread that owns it, and only at
                    ' depth 0.
                    If (m_RecordLockDepth = 0 AndAlso Me.m_RecordLockThreadID = CurrentThreadID()) Then
                        Me.m_RecordLockThreadID = 0
                    End If

                    If (Not success AndAlso m_RecordLockDepth > 0) Then
                        ' The backoff grows with the attempt count: a random fraction of 0.1 times
                        ' ceiling(attempt/10). For example, attempt 25 sleeps up to 0.3, and
                        ' attempts 1 to 10 sleep up to 0.1.
                        General_Status_Sleep(Rnd() * 0.1 * Math.Ceiling(attempt0 / 10), , , , connection)
                    End If

                End While
            Catch ex As Exception
                success = False
                errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner")
            End Try

            If (success) Then
                ' A success must lower the depth; if the depth did not drop, the result is turned
                ' into a failure.
                If (saveDepth <= m_RecordLockDepth) Then
                    success = False
                    errorMessage = "Success, but depth unchanged (was " & saveDepth & ", now " & Me.m_RecordLockDepth & "): " & errorMessage
                End If
            Else
                If (saveDepth <> m_RecordLockDepth) Then
                    errorMessage &= " DEPTH CHANGED (was " & saveDepth & ", now " & Me.m_RecordLockDepth & ")"
                End If
            End If

            If (Not success) Then
                errorMessage &= ", ATTEMPTS:" & attempt0
                If (accessError) Then errorMessage &= ", HADACCCESSERROR"
                If (lastError <> "") Then
                    errorMessage &= ", LASTERROR: " & lastError
                End If
            End If
        End If

        ' Failures are reported with the process thread ID as the subclass name.
        GenerateFailMessage(success, "Storage_ReleaseRecordLock", errorMessage, "ThreadID: " & CurrentThreadID())

        Return success

    End Function

    Protected Overridable Function Storage_RequestRecordLockAndRefresh(ByRef connection As clsDPDatabaseConnectionWrapper, Optional spinOnRequest As Boolean = True, Optional forceAfterSpin As Boolean = True) As Boolean

        Dim errorMessage As String = ""
        Dim success As Boolean = True


        ' Takes one level of record lock on this object's row, and on the first level reloads the
        ' row so the object holds the latest stored values. It first waits for other threads of
        ' this process, then claims the row with an UPDATE that succeeds only when UpdateThreadID
        ' is 0 or NULL, and confirms the claim with a re-read. With forceAfterSpin, the final
        ' attempt overwrites any holder.
        If (Me.m_ID <= 0 OrElse Not Storage_ClassSupportsRecordLocking()) Then

        Else

            ' In-process gate: while another thread of this process owns the sequence, the request
            ' sleeps 0.1 per pass with no attempt limit. Without spinOnRequest, the first check
            ' fails.
            While (Me.m_RecordLockThreadID <> 0 AndAlso Me.m_RecordLockThreadID <> CurrentThreadID() AndAlso success)
                If (spinOnRequest) Then
                    General_Status_Sleep(0.1, , , , connection)
                Else
                    success = False
                    errorMessage = "Spin on request timed out."
                End If
            End While

            If (success) Then
                ' The gate is claimed before touching the database, so other threads of this
                ' process wait in the loop above.
                Me.m_RecordLockThreadID = CurrentThreadID()

                Dim saveDepth As Integer = Me.m_RecordLockDepth
                Dim attempt0 As Integer = 0
                Dim accessError As Boolean = False
                Dim lastError As String = ""
                Dim errorVerify As String = ""
                Dim zeroAttempts As Integer = 0
                Dim lockThreadID As Integer
                Dim overrideLock As Boolean
                Dim operation As String
                Dim myThreadID As Integer

                Try
                    success = False
                    ' The loop stops on success, after 100 attempts, when there is no database,
                    ' after 10 read-backs of zero in a row, or if the depth rises above its
                    ' starting value.
                    While (Not success AndAlso attempt0 < RECORDLOCK_MAXATTEMPTS_GET AndAlso g_DBAccess IsNot Nothing AndAlso zeroAttempts < RECORDLOCK_MAXATTEMPTS_ZERO AndAlso Me.m_RecordLockDepth <= saveDepth)
                        attempt0 = attempt0 + 1
                        If (errorMessage <> "") Then lastError = errorMessage
                        errorMessage = ""

                        lockThreadID = Storage_GetRecordLockValue(connection, errorVerify)
                        myThreadID = MyComputerThreadID()

                        ' The row already holds this computer-thread ID: the first level refreshes
                        ' from the database, and deeper levels are just counted.
                        If (lockThreadID = myThreadID) Then

                            If (Me.m_RecordLockDepth = 0) Then
                                If (Storage_Refresh(connection)) Then
                                    success = True
                                    Me.m_RecordLockDepth = 1
                                Else
                                    success = False
                                    ' When the refresh fails, the row lock is written back to 0 so
                                    ' another holder can take it, and the loop retries.
                                    Storage_SetRecordLockValue(0, errorVerify, connection)
                                    errorMessage = "Refresh failed."
                                End If
                            Else
                                success = True
                                Me.m_RecordLockDepth += 1
                            End If

                        ElseIf (lockThreadID = -1) Then 'Access error

                            success = False
                            errorMessage = "Failed to access lock: " & errorVerify
                            If (Not accessError) Then
                                General_Status_Sleep(0.5, , , , connection)
                                accessError = True
                            End If

                        ElseIf (lockThreadID = 0 OrElse (forceAfterSpin AndAlso attempt0 >= RECORDLOCK_MAXATTEMPTS_GET)) Then

                            ' The row is free, or this is the final attempt with forceAfterSpin.
                            ' overrideLock is True only at attempt 100; it drops the free-only
                            ' condition from the UPDATE, so another holder's value is overwritten
                            ' and an error message is sent.
                            overrideLock = (attempt0 >= RECORDLOCK_MAXATTEMPTS_GET)

                            If (overrideLock) Then
                                operation = "Overriding record lock for " & Me.Object_ClassFriendlyName & " after " & attempt0 & " attempts."
                                errorMessage &= ", ATTEMPTS:" & attempt0
                                If (forceAfterSpin) Then errorMessage &= ", FORCEAFTERSPIN"
                                If (accessError) Then errorMessage &= ", HADACCCESSERROR"
                                If (lastError <> "") Then errorMessage &= ", LASTERROR: " & lastError
                                Me.GenerateMessage("Overriding record lock for " & Me.Object_ClassFriendlyName, clsDPMessage.MessageSeverity.Severity_Error)
                            End If

                            ' The conditional set is followed by a re-read, and only a read-back
                            ' equal to this computer-thread ID counts as owning the lock.
                            If (Storage_SetRecordLockValue(MyComputerThreadID, errorVerify, connection, overrideLock)) Then

                                lockThreadID = Storage_GetRecordLockValue(connection, errorVerify)
                                myThreadID = MyComputerThreadID()

                                If (lockThreadID = myThreadID) Then
                                    ' A depth above zero while the row was found free means the
                                    ' row lock was lost between calls; a new level is counted and
                                    ' an error message is sent.
                                    If (Me.m_RecordLockDepth > 0) Then
                                        success = True
                                        Me.GenerateMessage("Obtained new lock when depth already " & m_RecordLockDepth & " for " & Me.Object_ClassFriendlyName, clsDPMessage.MessageSeverity.Severity_Error)
                                        Me.m_RecordLockDepth += 1
                                    ElseIf Storage_Refresh(connection) Then
                                        success = True
                                        Me.m_RecordLockDepth = 1
                                    Else
                                        success = False
                                        Me.GenerateMessage("Refresh failed after obtained lock for " & Me.Object_ClassFriendlyName & ", releasing and retrying.", clsDPMessage.MessageSeverity.Severity_Error)
                                        If Not Storage_SetRecordLockValue(0, errorVerify, connection) Then Me.GenerateMessage("Release failed after failed refresh for " & Me.Object_ClassFriendlyName & ", releasing and retrying.", clsDPMessage.MessageSeverity.Severity_Error)
                                        errorMessage &= "Refresh failed: CurrentID=" & lockThreadID & ", MyID=" & MyComputerThreadID()
                                    End If

                                Else
                                    success = False
                                    errorMessage &= "After set: CurrentID=" & lockThreadID & ", MyID=" & MyComputerThreadID()

                                    ' A read-back of 0 after a set counts toward the limit of 10
                                    ' zero attempts; seeing any other holder resets that count.
                                    If lockThreadID = 0 Then
                                        zeroAttempts = zeroAttempts + 1
                                    Else
                                        zeroAttempts = 0
                                    End If

                                End If
                            Else
                                success = False
                                errorMessage &= "SetRecordLockValue failed: " & errorVerify
                            End If
                        Else
                            ' Another holder has the row, so this attempt waits with the random
                            ' backoff and tries again.
                            success = False
                            errorMessage &= "Lock held by " & lockThreadID
                        End If

                        If (Not success) Then
                            General_Status_Sleep(Rnd() * 0.1 * Math.Ceiling(attempt0 / 10), , , , connection)
                        End If

                    End While
                Catch ex As Exception
                    success = False
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, "inner")
                End Try

                If (success) Then
                    ' A success must raise the depth; if it did not rise, the result is turned
                    ' into a failure.
                    If (saveDepth >= Me.m_RecordLockDepth) Then
                        success = False
                        errorMessage = "Success, but depth unchanged (was " & saveDepth & ", now " & Me.m_RecordLockDepth & "): " & errorMessage
                    End If
                Else
                    ' The request failed with no levels held, so the in-process gate is released
                    ' and other threads can continue. If some depth is still held, the gate stays
                    ' with this thread.
                    If (Me.m_RecordLockDepth = 0) Then Me.m_RecordLockThreadID = 0
                    If (saveDepth <> Me.m_RecordLockDepth) Then
                        errorMessage &= " DEPTH CHANGED (was " & saveDepth & ", now " & Me.m_RecordLockDepth & ")"
                    End If
                End If

                If (Not success) Then
                    errorMessage &= ", ATTEMPTS:" & attempt0
                    If (forceAfterSpin) Then errorMessage &= ", FORCEAFTERSPIN"
                    If (accessError) Then errorMessage &= ", HADACCCESSERROR"
                    If (lastError <> "") Then errorMessage &= ", LASTERROR: " & lastError
                End If

            End If
        End If

        ' A missing database is not reported as a failure message, although the call still returns
        ' False.
        GenerateFailMessage(success OrElse g_DBAccess Is Nothing, "Storage_RequestRecordLockAndRefresh", errorMessage, "ThreadID: " & CurrentThreadID())

        Return success

    End Function

    '----------------------------------------------------------------------------
    Private Function Storage_GetRecordLockValue(ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String) As Integer

        ' Returns the UpdateThreadID stored in this object's row. Returns -1 with "Database not
        ' available." when there is no database, and the lock loops treat -1 as an access error.
        Dim rVal As Integer

        If (g_DBAccess IsNot Nothing) Then

            Dim sqlString As String = "SELECT UpdateThreadID FROM " & Me.Storage_TableName & " WHERE ID = " & Me.m_ID

            rVal = g_DBAccess.GetSingleValueAsLong(sqlString, connection, -1, 1, True, "GetRecordLockValue", True, True, True, errorMessage)

        Else

            rVal = -1
            errorMessage = "Database not available."

        End If

        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Private Function Storage_SetRecordLockValue(value As Integer, ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper, Optional overrideValueCheck As Boolean = False) As Boolean

        ' Writes the value into UpdateThreadID. A non-zero value is written only while the column
        ' is 0 or NULL, unless overrideValueCheck is set; writing 0 (a release) is unconditional.
        ' Example: value 7 for ID 12 without override gives "UPDATE T SET UpdateThreadID = 7 WHERE
        ' ID = 12 AND ((UpdateThreadID = 0) OR (UpdateThreadID IS NULL))".
        Dim rVal As Boolean

        If (g_DBAccess IsNot Nothing) Then

            Dim sqlString As String = "UPDATE " & Storage_TableName & " SET UpdateThreadID = " & value
            sqlString &= " WHERE ID = " & Me.m_ID

            If (Not overrideValueCheck AndAlso value <> 0) Then
                sqlString &= " AND ((UpdateThreadID = 0) OR (UpdateThreadID IS NULL))"
            End If

            rVal = g_DBAccess.ExecuteSQL(sqlString, errorMessage, connection, True, 1)

        Else

            rVal = False
            errorMessage = "Database not available."

        End If

        Return rVal

    End Function

    '----------------------------------------------------------------------------
    Protected Sub Storage_VerifyColumn_Boolean(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, columnName As String, ByRef errorMessage As String, ByRef tableChanged As Boolean, Optional initialValue As Boolean = False)

        'Notes: if success=false on input, returns immediately with success=false.
        '        if tableChanged=true on input, assumes new column added to caller's table

        If (g_DBAccess Is Nothing) Then

            success = False

        ElseIf (success) Then

            ' The default is written as the database's own true or false literal rather than as a
            ' .NET Boolean.
            Dim columnChanged As Boolean
            Dim initialValueSQL As String

            columnChanged = False

            If (initialValue) Then
                initialValueSQL = g_DBAccess.DatabaseValue_True
            Else
                initialValueSQL = g_DBAccess.DatabaseValue_False
            End If

            ' Asks ColumnExists about a bit column with the chosen default. A reported change is
            ' added into tableChanged, so an earlier True is never reset.
            success = success AndAlso g_DBAccess.ColumnExists(Storage_TableName, columnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_bit, , initialValueSQL, errorMessage, columnChanged)

            If (columnChanged) Then tableChanged = True

        End If

    End Sub

    '----------------------------------------------------------------------------
    Protected Sub Storage_VerifyColumn_Date(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, columnName As String, ByRef errorMessage As String, ByRef tableChanged As Boolean, Optional initialValue As Date = #12/30/1899#)

        'Notes: if success=false on input, returns immediately with success=false.
        '        if tableChanged=true on input, assumes new column added to caller's table

        If (g_DBAccess Is Nothing) Then

            success = False

        ElseIf (success) Then

            Dim columnChanged As Boolean

            columnChanged = False

            ' The default date is converted with DatabaseValue_Date before it reaches
            ' ColumnExists.
            success = success AndAlso g_DBAccess.ColumnExists(Storage_TableName, columnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_datetime, , g_DBAccess.DatabaseValue_Date(initialValue), errorMessage, tableChanged)

        End If

    End Sub

    '----------------------------------------------------------------------------
    Protected Sub Storage_VerifyColumn_Double(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, columnName As String, ByRef errorMessage As String, ByRef tableChanged As Boolean, Optional initialValue As Double = 0)

        'Notes: if success=false on input, returns immediately with success=false.
        '        if tableChanged=true on input, assumes new column added to caller's table

        If (g_DBAccess Is Nothing) Then

            success = False

        ElseIf (success) Then

            Dim columnChanged As Boolean

            columnChanged = False

            ' initialValue is passed to ColumnExists as a Double for a float column.
            success = success AndAlso g_DBAccess.ColumnExists(Storage_TableName, columnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_float, , initialValue, errorMessage, columnChanged)

            If (columnChanged) Then tableChanged = True

        End If

    End Sub

    '----------------------------------------------------------------------------
    Protected Sub Storage_VerifyColumn_Integer(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, columnName As String, ByRef errorMessage As String, ByRef tableChanged As Boolean, Optional initialValue As Integer = 0, Optional isAutoID As Boolean = False)

        'Notes: if success=false on input, returns immediately with success=false.
        '        if tableChanged=true on input, assumes new column added to caller's table

        If (g_DBAccess Is Nothing) Then

            success = False

        ElseIf (success) Then

            Dim columnChanged As Boolean

            columnChanged = False

            ' isAutoID is passed in both of the last two arguments; Storage_VerifyTable sets it
            ' from autoNumberIDField for the ID column only.
            success = success AndAlso g_DBAccess.ColumnExists(Storage_TableName, columnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_int, , initialValue, errorMessage, columnChanged, isAutoID, isAutoID)

            If (columnChanged) Then tableChanged = True

        End If

    End Sub

    '----------------------------------------------------------------------------
    Protected Sub Storage_VerifyColumn_Memo(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, columnName As String, ByRef errorMessage As String, ByRef tableChanged As Boolean, Optional initialValue As String = "")

        'Notes: if success=false on input, returns immediately with success=false.
        '        if tableChanged=true on input, assumes new column added to caller's table

        If (g_DBAccess Is Nothing) Then

            success = False

        ElseIf (success) Then

            Dim columnChanged As Boolean

            columnChanged = False

            ' The default is wrapped in single quotes to form a SQL string literal, so an empty
            ' default becomes ''.
            success = success AndAlso g_DBAccess.ColumnExists(Storage_TableName, columnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_ntext, , "'" & initialValue & "'", errorMessage, columnChanged)

            If (columnChanged) Then tableChanged = True

        End If

    End Sub

    '----------------------------------------------------------------------------
    Protected Sub Storage_VerifyColumn_String(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, columnName As String, width As Integer, ByRef errorMessage As String, ByRef tableChanged As Boolean, Optional initialValue As String = "", Optional verifyColumnWidth As Boolean = False)

        'Notes: if success=false on input, returns immediately with success=false.
        '        if tableChanged=true on input, assumes new column added to caller's table

        If (g_DBAccess Is Nothing) Then

            success = False

        ElseIf (success) Then

            Dim columnChanged As Boolean

            columnChanged = False

            ' width sets the nvarchar length used when the column is checked or created, and the
            ' default is quoted the same way as in the memo version.
            success = success AndAlso g_DBAccess.ColumnExists(Storage_TableName, columnName, connection, True, clsDPDatabaseAccess.ColumnDataTypeEnum.type_nvarchar, width, "'" & initialValue & "'", errorMessage, columnChanged)

            If (columnChanged) Then tableChanged = True

            If (success) Then
                ' When asked, it also resizes the column to width, even if nothing changed above.
                If (verifyColumnWidth) Then
                    success = g_DBAccess.ChangeColumnWidth(Storage_TableName, columnName, width, connection)
                End If
            End If
        End If

    End Sub

    '----------------------------------------------------------------------------
    Public Function Storage_VerifyIndices(ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Checks the primary-key index on ID unless the class excludes it, and the lock index on
        ' ID plus UpdateThreadID for classes that support locking. Class-specific indices are
        ' checked only if the earlier checks left rVal True. An exception gives False without any
        ' message.
        Dim rVal As Boolean = True

        Try
            ' make index which is a primary key
            If (Not Storage_VerifyIndices_ExcludeIDField()) Then Database_VerifyIndexWithCheck(rVal, INDEX_PRIMARYKEY, Me.Storage_TableName, connection, errorMessage, s_ID)

            If (Storage_ClassSupportsRecordLocking()) Then
                Database_VerifyIndexWithCheck(rVal, INDEX_RECORDLOCK, Me.Storage_TableName, connection, errorMessage, s_ID, s_UpdateThreadID)
            End If

            ' verify class specific indices
            If (rVal) Then rVal = Storage_VerifyIndices_ClassSpecific(errorMessage, connection)
        Catch ex As Exception
            rVal = False
        End Try

        Return rVal
    End Function

    Protected Overridable Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Return True
    End Function

    Protected Overridable Function Storage_VerifyIndices_ExcludeIDField() As Boolean
        Return False
    End Function

    Public Function Storage_VerifyRelationships(ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Runs only the class hook; an exception gives False without setting errorMessage.
        Dim rVal As Boolean = True

        Try
            If (rVal) Then rVal = Storage_VerifyRelationships_ClassSpecific(errorMessage, connection)
        Catch ex As Exception
            rVal = False
        End Try

        Return rVal
    End Function

    Protected Overridable Function Storage_VerifyRelationships_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Return True
    End Function

    Public Function Storage_VerifyTable(ByRef errorMessage As String, Optional autoNumberIDField As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        ' Ensures the ID column (autonumbered by default) and, for lock classes, UpdateThreadID,
        ' then the class columns. Indices are rebuilt only when some column was added or changed,
        ' and relationships are checked last. Each column helper returns early once rVal is False,
        ' so the first failure's message is kept.
        Dim rVal As Boolean = True
        Dim tableChanged As Boolean = False

        Try

            'Verify Base Class Fields
            Storage_VerifyColumn_Integer(rVal, connection, s_ID, errorMessage, tableChanged, , autoNumberIDField)

            If (Storage_ClassSupportsRecordLocking()) Then
                Storage_VerifyColumn_Integer(rVal, connection, s_UpdateThreadID, errorMessage, tableChanged)
            End If

            'Verify child class fields & tables
            Storage_VerifyTable_ClassSpecific(rVal, connection, errorMessage, tableChanged)

            ' A failure with no message gets "Unknown reason", so the final report is not blank.
            If (Not rVal AndAlso errorMessage = "") Then errorMessage = "Unknown reason"

            If (rVal) Then
                If (tableChanged) Then
                    If Not Storage_VerifyIndices(errorMessage, connection) Then
                        rVal = False
                        errorMessage = "Storage_VerifyIndices failed for " & Storage_TableName & ": " & errorMessage
                    End If
                End If
            End If

            If (rVal) Then
                If Not Storage_VerifyRelationships(errorMessage, connection) Then
                    rVal = False
                    errorMessage = "Storage_VerifyRelationships failed for " & Storage_TableName & ": " & errorMessage
                End If
            End If

        Catch ex As Exception
            GenerateExceptionMessage(ex, System.Reflection.MethodBase.GetCurrentMethod, , Storage_TableName)
            errorMessage = "Exception: " & ex.Message
            rVal = False
        End Try

        GenerateFailMessage(rVal, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, Storage_TableName)

        Return rVal

    End Function

    ''' <summary>
    ''' Receives the same success and tableChanged flags as the base columns, so it can chain the
    ''' Storage_VerifyColumn_* helpers and their early exit after a failure.
    ''' </summary>
    Protected MustOverride Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)

    ''' <summary>
    ''' Inserts or updates this object's row. An ID of 0 or less means insert: the row is added
    ''' through the wrapper or by direct SQL, and the generated ID is read back into m_ID. A
    ''' positive ID updates the matching row and fails if it is missing. Storage_Write_ClassSpecific
    ''' fills the columns, and Storage_Write_Children runs only after a successful write.
    ''' </summary>
    Public Overridable Function Storage_Write(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional allowDuringMaintenance As Boolean = False, Optional onIDNotFound As Boolean = False, Optional ByRef errorMessage As String = "") As Boolean

        '   write the record
        Dim rVal As Boolean = True
        Dim storageAction As String
        Dim semaphoreWaiting As Boolean
        Dim recordsAffected As Integer
        Dim recordNotFound As Boolean
        Dim saveID As Integer
        Dim newRecord As Boolean

        errorMessage = ""

        storageAction = "unknown"
        semaphoreWaiting = False
        recordsAffected = 0
        recordNotFound = False

        saveID = Me.m_ID
        ' newRecord is fixed from the incoming ID before any write, and the defer flag is cleared
        ' whether or not the write succeeds.
        newRecord = (Me.m_ID <= 0)

        Me.m_DeferAddToDatabase = False

        If (g_DBAccess Is Nothing) Then

            rVal = False
            errorMessage = "Database not available."

        Else

            Dim classSemaphoreHeld As Boolean = False

            ' Only an ID of 0 serializes writes for each class. If StorageWriteForClass_Count
            ' reports more than 1 after the semaphore is taken, the write is abandoned as a loop
            ' and the semaphore released.
            If (Me.m_ID = 0) Then

                storageAction = "get semaphore " & StorageWriteForClass_HeldByReportString(Me.Object_ClassID)
                If (Not StorageWriteForClass_WaitOne(Me.Object_ClassID)) Then

                    rVal = False
                    errorMessage = "could not get semaphore"
                ElseIf (StorageWriteForClass_Count(Me.Object_ClassID) > 1) Then

                    StorageWriteForClass_Release(Me.Object_ClassID)
                    rVal = False
                    errorMessage = "storage_write loop"

                Else

                    classSemaphoreHeld = True

                End If

            End If


            If (rVal) Then

                Try
                    Dim wrapper As clsDPDataSetWrapper = Nothing
                    Dim sqlString As String

                    'Build SQL Select string to query the proper row in the table
                    sqlString = "SELECT TOP 1 " & Storage_TableName & ".* FROM " & Storage_TableName

                    ' For inserts the query has no WHERE clause; the wrapper opens InsertOnly and
                    ' only AddNew is used on it.
                    If (newRecord OrElse m_ID < 0) Then
                        newRecord = True
                        If (m_ID > 0 AndAlso Not onIDNotFound) Then
                            rVal = False
                            errorMessage = "newRecord and ID both set"
                        End If
                        sqlString = sqlString & ";"
                    ElseIf (Me.m_ID = ID_NOT_RETRIEVED) Then
                        ' An ID still marked as not retrieved must not be written.
                        rVal = False
                        errorMessage = "ID_NOT_RETRIEVED"
                    ElseIf (Me.m_ID = 0) Then
                        rVal = False
                        errorMessage = "newRecord and ID both unset"
                    Else
                        ' Example: table T and ID 12 give "SELECT TOP 1 T.* FROM T WHERE
                        ' (((T.ID)=12));".
                        sqlString = sqlString & " WHERE (((" & Storage_TableName & ".ID)=" & m_ID & "));"
                    End If


                    If (rVal) Then

                        ' Direct inserts skip the wrapper completely, including
                        ' Storage_Write_ClassSpecific, and do not read a new ID back here.
                        If (newRecord AndAlso DoDirectSQLForInserts) Then

                            storageAction = "direct insert new " & Object_ClassFriendlyName
                            rVal = Storage_Write_DoDirectSQLInsert(errorMessage, connection)
                            If (Not rVal) Then errorMessage = "Storage_Write_DoDirectSQLInsert failed"

                        Else

                            '   Get record set wrapper object
                            If (g_DBAccess IsNot Nothing) Then

                                storageAction = "open wrapper to write " & Object_ClassFriendlyName
                                Dim lockType As clsDPDataSetWrapper.LockTypeEnum = clsDPDataSetWrapper.LockTypeEnum.SingleRowUpdate
                                ' New rows open the wrapper InsertOnly, and existing rows open it
                                ' with a single-row update lock.
                                If newRecord Then lockType = clsDPDataSetWrapper.LockTypeEnum.InsertOnly

                                wrapper = g_DBAccess.GetDataSetWrapper(sqlString, connection, lockType, 30, True, allowDuringMaintenance)
                                Try

                                    If (wrapper IsNot Nothing) Then

                                        If (newRecord) Then
                                            storageAction = "add new " & Object_ClassFriendlyName
                                            wrapper.AddNew()
                                        ElseIf (wrapper.EOF) Then

                                            ' A positive ID whose row is gone fails and sets
                                            ' recordNotFound.
                                            rVal = False
                                            errorMessage = "ID# " & m_ID & " not found in " & Storage_TableName & " table"
                                            recordNotFound = True
                                        End If

                                        If (rVal) Then
                                            storageAction = "write class specific " & Object_ClassFriendlyName
                                            rVal = Storage_Write_ClassSpecific(wrapper)
                                            If (Not rVal) Then errorMessage = "Storage_Write_ClassSpecific failed (missing column?)"

                                            If (newRecord) Then
                                                storageAction = "update new " & Object_ClassFriendlyName
                                            Else
                                                storageAction = "update existing " & Object_ClassFriendlyName & " #" & Me.m_ID
                                            End If

                                            ' Update runs even when the class hook returned False.
                                            ' For new rows the ID column name is passed, and the
                                            ' next lines read the generated ID back from the
                                            ' wrapper.
                                            wrapper.Update(clsDPDataSetWrapper.UpdateTypeEnum.Normal, newRecord, s_ID)

                                            If (newRecord) Then

                                                m_ID = wrapper(s_ID)
                                                ' An ID of 0 after an insert means no ID was
                                                ' assigned.
                                                If (Me.m_ID = 0) Then
                                                    rVal = False
                                                    errorMessage = "newRecord failed to create new ID"
                                                End If

                                            End If

                                        End If
                                    Else
                                        rVal = False
                                        errorMessage = g_DBAccess.GetLastError("Storage_Write")
                                    End If

                                Catch ex As Exception
                                    rVal = False
                                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, storageAction, Storage_TableName)
                                    If (wrapper IsNot Nothing AndAlso wrapper.LastErrorMessage <> "") Then errorMessage &= " " & wrapper.LastErrorMessage
                                Finally
                                    If (wrapper IsNot Nothing) Then
                                        Try
                                            ' A failure while closing replaces any earlier error
                                            ' message and fails the write.
                                            wrapper.Close()
                                        Catch ex As Exception
                                            rVal = False
                                            errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, storageAction, Storage_TableName)
                                        End Try
                                        wrapper = Nothing
                                    End If
                                End Try
                            Else

                                rVal = False
                                errorMessage = "Database not available."

                            End If


                        End If

                    End If

                Catch ex As Exception
                    rVal = False
                    errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod, storageAction, Storage_TableName)
                Finally

                    ' The class semaphore is released in the Finally block, so an exception during
                    ' the write cannot leave later writes of this class blocked.
                    If (classSemaphoreHeld) Then
                        StorageWriteForClass_Release(Me.Object_ClassID)
                    End If

                End Try

            End If

            If (rVal) Then
                ' Children are written only after this row succeeded, so a new parent already has
                ' its ID when they run.
                rVal = Storage_Write_Children(connection)
                If (Not rVal) Then errorMessage = "Storage_Write_Children failed"
            End If

            ' Failures are reported here for every class except clsDPMessage, and the note about
            ' deletion is added to the message.
            If (Not rVal AndAlso Not TypeOf Me Is clsDPMessage AndAlso g_DBAccess IsNot Nothing) Then
                errorMessage &= " (object probably deleted)"
                GenerateFailMessage(rVal, System.Reflection.MethodBase.GetCurrentMethod, errorMessage, Storage_TableName)
            End If

            ' With onIDNotFound, both success and failure are logged with the old and the current
            ' ID.
            If (onIDNotFound AndAlso g_DBAccess IsNot Nothing) Then
                If (rVal) Then
                    GenerateMessage("Resolved ID not found by creating new record. " & Storage_TableName & " ID#" & saveID & " updated to ID#" & Me.m_ID & ".", clsDPMessage.MessageSeverity.Severity_Debug_Info)
                Else
                    GenerateMessage("Not able to resolve ID not found by creating new record. " & Storage_TableName & " ID#" & saveID & " currently ID#" & Me.m_ID & ".", clsDPMessage.MessageSeverity.Severity_Debug_Error)
                End If
            End If

        End If

        Return rVal

    End Function

    ''' <summary>
    ''' Copies the object's fields into the wrapper's current row, which may be new or existing.
    ''' Returning False still lets Update run, but it fails the write.
    ''' </summary>
    Protected MustOverride Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean

    ''' <summary>
    ''' The base version does nothing and returns False, so DoDirectSQLForInserts needs this
    ''' overridden.
    ''' </summary>
    Protected Overridable Function Storage_Write_DoDirectSQLInsert(ByRef errorMessage As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Return False
    End Function

    Protected Overridable Function Storage_Write_Children(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Return True
    End Function

    Protected Overridable Function UndeleteSubstructures(ByRef errorMessage As String) As Boolean

        errorMessage = ""
        Return True

    End Function

    ''' <summary>
    ''' True for Unset and reasons 1 to 3, for example MakeBackupCopy (2) is below 4; False for the
    ''' seed and sibling reasons.
    ''' </summary>
    Public Shared Function CopyReason_CopyID(copyReason As CopyReasonEnum) As Boolean

        Return copyReason < CopyReasonEnum.__Division__LessThanCopiesID

    End Function

    ''' <summary>
    ''' True for values below 7, meaning Unset, reasons 1 to 3 and the seed reasons 5 and 6; the
    ''' sibling reasons 9 and 10 give False.
    ''' </summary>
    Public Shared Function CopyReason_CopyOwnershipIDs(copyReason As CopyReasonEnum) As Boolean

        Return copyReason < CopyReasonEnum.__Division__LessThanCopiesOwnerID

    End Function

#End Region

End Class
