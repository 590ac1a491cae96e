' Supplies engine status services through shared module-level fields. A once-per-second CPU and
' memory sampler keeps five-slot rolling sums and sets a throttling flag. Accessors expose the
' local computer's identity and type. The local processing state is tracked, persisted as a
' setting and pushed to the server. An interruptible sleep shows countdown text. Every message
' entry point here funnels into GenerateMessage_Common, which writes the message through
' Database_AddMessage.
Imports System.Reflection

Partial Friend Module modDPEngine

    ''' <summary>
    ''' Samples at most once per second: the sentinel date 1/1/1900 forces the first sample, and
    ''' later calls within 1000 ms return True with nothing changed. The five slots form a ring
    ''' buffer whose running sums always equal the total of their contents.
    ''' </summary>
    Private Function MonitorComputerPerformance() As Boolean
        Dim success As Boolean = True
        Dim message As String = ""

        Try

            ' A negative index would fail on the array access, so it is reported as a failure
            ' instead.
            If l_Throttling_Index < 0 Then

                success = False
                message = "Throttling index = " & l_Throttling_Index

            ElseIf l_Throttling_LastUpdateUTCTime = #1/1/1900# OrElse Date.UtcNow.Subtract(l_Throttling_LastUpdateUTCTime).TotalMilliseconds >= 1000 Then

                ' The oldest sample is taken out of the sum before its slot is overwritten,
                ' keeping each sum equal to the five stored values.
                l_ThrottlingCPU_Sum -= l_ThrottlingCPU_Counts(l_Throttling_Index)
                l_ThrottlingMemory_Sum -= l_ThrottlingMemory_Counts(l_Throttling_Index)

                l_ThrottlingCPU_Counts(l_Throttling_Index) = Performance_CPUUsagePercent()
                l_ThrottlingMemory_Counts(l_Throttling_Index) = Performance_PercentComputerMemoryInUse()

                l_ThrottlingCPU_Sum += l_ThrottlingCPU_Counts(l_Throttling_Index)
                l_ThrottlingMemory_Sum += l_ThrottlingMemory_Counts(l_Throttling_Index)

                l_Throttling_Index += 1
                ' Wraps after slot 4, so the count arrays need at least five elements.
                If l_Throttling_Index = 5 Then l_Throttling_Index = 0

                ' Averages over five regardless of how many samples have been taken. For example,
                ' a CPU sum of 480 gives 96, which is above 95, so throttling is needed. Memory
                ' use is summed but does not affect the flag.
                l_Throttling_Needed = l_ThrottlingCPU_Sum / 5 > 95
                l_Throttling_LastUpdateUTCTime = Date.UtcNow

            End If

        Catch ex As Exception

            success = False
            message = clsDPMessage.GenerateExceptionMessageText(ex, MethodInfo.GetCurrentMethod, "", "")

        End Try

        ' Called on both the success and the failure path, with the outcome and any message text.
        General_GenerateFailMessage(success, MethodInfo.GetCurrentMethod, message, "")

        Return success

    End Function

    Public Enum SpecialProcessingStateEnum
        AllSpecialProcessingAllowed
        ExtraSpecialProcessingAllowed
        NoExtraSpecialProcessingAllowed
    End Enum

    Public Enum StartupModeType
        Startup_User
        Startup_Restart
        Startup_Auto
    End Enum

#Region "Computer object and properties"

    Public Function MyComputerID() As Integer
        Return l_MyComputerID
    End Function

    Public Function MyComputerRecord() As clsDPComputer
        Return l_MyComputerRecord
    End Function

    ''' <summary>
    ''' Combines the computer ID with the thread ID so that threads on one computer get distinct
    ''' values. With computer ID 3, thread 2 and a constant of 1000, the result is 2003.
    ''' </summary>
    Public Function MyComputerThreadID() As Integer
        Return l_MyComputerID + (CurrentThreadID() * EVOLVE_MAXIMUMTASKSADDED)
    End Function

    ''' <summary>
    ''' Evaluation mode is checked first, so it wins if the engine is also activated. When neither
    ''' mode applies, the result is Unset.
    ''' </summary>
    Public Function MyComputerType() As clsDPComputer.ComputerTypeEnum

        If Engine_IsInEvaluationMode() Then
            If Engine_IsAgentOnly() Then
                Return clsDPComputer.ComputerTypeEnum.Evaluation_AgentOnly
            Else
                Return clsDPComputer.ComputerTypeEnum.Evaluation
            End If
        ElseIf Engine_IsActivated() Then
            If Engine_IsAgentOnly() Then
                Return clsDPComputer.ComputerTypeEnum.AgentOnly
            Else
                Return clsDPComputer.ComputerTypeEnum.AgentAndInterface
            End If
        Else
            Return clsDPComputer.ComputerTypeEnum.Unset
        End If

    End Function

    Public Function OpenFormCount() As Long
        Return l_OpenFormCount
    End Function
#End Region

#Region "Engine state"

    ''' <summary>
    ''' Acts only when the state actually changes. Once a connected state has been seen, the
    ''' unpaused latch stays set, since nothing here clears it. Only from then on are changes saved
    ''' to "Last Processing State". With no change, the result is True.
    ''' </summary>
    Private Function SetEngineState(ByVal newState As clsDPComputer.ComputerStateEnum, Optional ByVal updateRegistry As Boolean = True) As Boolean

        Dim success As Boolean = True

        If l_Status_LocalState <> newState Then

            l_Status_LocalState = newState

            If newState = clsDPComputer.ComputerStateEnum.Connected_Processing OrElse newState = clsDPComputer.ComputerStateEnum.Connected_Waiting Then
                l_Status_LocalStateWasUnpaused = True
            End If

            If updateRegistry AndAlso l_Status_LocalStateWasUnpaused Then
                success = SetComputerSetting("Last Processing State", newState)
            End If

        End If

        Return success

    End Function

    ''' <summary>
    ''' CLng(True) is -1, so callers get -1 on success and 0 on failure or when the record or
    ''' database access is missing.
    ''' </summary>
    Public Function UpdateStatusOnServer(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Long
        Dim success As Boolean = True

        If (l_MyComputerRecord IsNot Nothing) AndAlso (g_DBAccess IsNot Nothing) Then
            If Not l_MyComputerRecord.UpdateStatus(l_Status_LocalState, connection) Then success = False
        Else
            success = False
        End If

        Return CLng(success)
    End Function

    Public Sub System_Sleep(milliseconds As Integer)
        Sleep(milliseconds)
    End Sub

    ''' <summary>
    ''' Waits until a Now-based deadline, leaving early on a shutdown request unless ignoreStop is
    ''' set. The result is True only if the full time elapsed.
    ''' </summary>
    Public Function Status_Sleep(seconds As Double, Optional ByVal text As String = "", Optional ByVal ignoreStop As Boolean = False, Optional ByVal inSleepLoop As Boolean = False, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean

        Dim success As Boolean = True
        Dim timeUp As Date
        Dim showStatusTextWithCountdown As Boolean

        Try

            If text <> "" Then Status_SetGeneralStatusText(text)

            timeUp = Now.AddMilliseconds(seconds * 1000)
            ' Countdown text is shown only for waits of five seconds or more.
            showStatusTextWithCountdown = seconds >= 5

            Do While Now < timeUp AndAlso (ignoreStop OrElse l_Status_LocalState <> clsDPComputer.ComputerStateEnum.ShutdownRequested)

                Dim SecondsBeforeTimeUp As Integer = CInt(DateDiff(DateInterval.Second, Now, timeUp))

                ' Sleeps in 500 ms steps while at least a whole second remains, then in 100 ms
                ' steps, so the deadline is overshot by at most about 100 ms.
                If SecondsBeforeTimeUp >= 1 Then

                    If showStatusTextWithCountdown Then Status_SetGeneralStatusText(text & " (" & SecondsBeforeTimeUp & " seconds)")

                    Sleep(500)

                Else

                    Sleep(100)

                End If

                ' Pumps window messages only on the main thread, keeping the UI responsive during
                ' long waits.
                If IsMainThread(0) Then
                    Application.DoEvents()
                End If

            Loop

            ' Clears the status text only if this call set it.
            If text <> "" Then Status_ClearGeneralStatusText()

            success = Now >= timeUp

        Catch ex As Exception

            success = False

            General_GenerateExceptionMessage(ex, MethodInfo.GetCurrentMethod, ex.StackTrace, "")

        End Try

        Return success

    End Function

#Region "Current status"

    Public Function Status_GeneralStatusText() As String
        Return l_Status_GeneralStatusText
    End Function
    Public Sub Status_ClearGeneralStatusText()
        Status_SetGeneralStatusText("")
    End Sub
    Public Sub Status_SetGeneralStatusText(ByVal text As String)
        l_Status_GeneralStatusText = text
    End Sub

    Public Function Status_ProcessingStatusText() As String
        Return l_Status_ProcessingStatusText
    End Function

    Public Function Status_StopImmediately(Optional inLoop As Boolean = False) As Boolean
        Dim stopImmediately As Boolean = False

        ' When called from a loop while the computer is not idle, this processes pending UI
        ' messages before returning.
        If inLoop AndAlso Not IsComputerIdle(-1) AndAlso Not stopImmediately Then Application.DoEvents()

        Return stopImmediately

    End Function

#End Region

#Region "Messaging"

    ''' <summary>
    ''' Forwards with no connection and task ID 0, so these messages use the default database path.
    ''' </summary>
    Private Sub HandleMessageGenerated(ByRef message As clsDPMessage)

        GenerateMessage_Common(message.Text, message.Severity, Nothing, 0)

    End Sub

    Private Sub GenerateMessage(ByVal text As String, Optional ByVal severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional associatedTaskID As Integer = Nothing)

        GenerateMessage_Common(text, severity, connection, associatedTaskID)

    End Sub

    Private Sub GenerateExceptionMessage(ex As Exception, Optional methodBase As System.Reflection.MethodBase = Nothing, Optional duringAction As String = "", Optional subclassName As String = "")

        ' Exception text is always recorded at debug-error severity, whatever the caller's
        ' context.
        GenerateMessage(clsDPMessage.GenerateExceptionMessageText(ex, methodBase, duringAction, subclassName), clsDPMessage.MessageSeverity.Severity_Debug_Error)

    End Sub

    Public Function GenerateMessage_Common(ByVal text As String, Optional ByVal severity As clsDPMessage.MessageSeverity = clsDPMessage.MessageSeverity.Severity_Error, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing, Optional associatedTaskID As Integer = Nothing) As Boolean

        Dim success As Boolean = True

        ' Any exception from the database write is swallowed and reported only as a False return.
        Try

            success = Database_AddMessage(New clsDPMessage(text, severity, True, Nothing), connection)

        Catch ex As Exception

            success = False

        End Try

        Return success

    End Function

#End Region

#End Region

End Module
