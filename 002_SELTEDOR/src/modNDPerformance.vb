' Reports machine state for the rest of the program: minutes since the last user input and whether
' an idle threshold has passed, total CPU load sampled at most once per second, physical and
' virtual memory use, a timed-sleep ratio, a forced garbage collection, and whether a named
' process is running. Idle and memory methods record exceptions in public flag and message fields
' instead of throwing, so callers read those fields after a call. CPU readings are cached in
' module-level fields that all calls share.
Imports System.Runtime.InteropServices

Module modNDPerformance

#Region "Idle Detection"

    ''' <summary>
    ''' Default threshold that both idle methods use when the caller passes none.
    ''' </summary>
    Private Const DEFAULT_IDLE_THRESHOLD_IN_MINUTES As Integer = 15 'minutes

    ''' <summary>
    ''' Set in the catch of Performance_MinutesSinceLastAction, which resets it to False at the
    ''' start of each call, so it describes only the most recent idle reading.
    ''' </summary>
    Public l_IdleDetector_HadError As Boolean = False
    Public l_IdleDetector_LastError As String = ""
    ''' <summary>
    ''' Set by the memory methods on exception but never cleared by them, so once True it stays True
    ''' until other code resets it.
    ''' </summary>
    Public l_MemoryMonitor_HadError As Boolean = False
    Public l_MemoryMonitor_LastError As String = ""

    '   The Declare Function has to go in the General Declarations area.
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)>
    Public Function GetLastInputInfo(ByRef plii As LASTINPUTINFO) As Integer
    End Function

    '   The User Defined Type (type of structure) has to go in the General Declarations area.
    Public Structure LASTINPUTINFO
        ''' <summary>
        ''' Must hold the structure's size before GetLastInputInfo is called; Len gives 8 here for
        ''' the two Integer fields.
        ''' </summary>
        Public cbSize As Integer
        ''' <summary>
        ''' Tick count, in milliseconds since system start, of the last input event, as filled in by
        ''' GetLastInputInfo.
        ''' </summary>
        Public dwTime As Integer
    End Structure

    ''' <summary>
    ''' Idle minutes are the current tick count minus the last-input tick, divided by 60,000; with
    ''' tc 1,000,000 and dwTime 820,000 the gap is 180,000 ms, or 3 minutes.
    ''' </summary>
    Public Function Performance_MinutesSinceLastAction() As Double
        Dim minutesSinceLastAction As Double = 0

        l_IdleDetector_HadError = False
        Dim tc As Integer
        Dim lii As LASTINPUTINFO
        Try
            tc = System.Environment.TickCount
            lii.cbSize = Len(lii)

            GetLastInputInfo(lii)

            ' A last-input tick later than the sampled tick count leaves the result at 0 instead
            ' of a negative time.
            If lii.dwTime <= tc Then
                Dim idle As Double = CType(lii.dwTime, Double)
                Dim sys As Double = CType(tc, Double)
                minutesSinceLastAction = (sys - idle) / 60000
            End If
        Catch ex As Exception
            l_IdleDetector_HadError = True
            l_IdleDetector_LastError = "Exception in Performance_MinutesSinceLastAction: " & ex.Message
            ' The nested Try keeps a failure while building the message from escaping; tc and
            ' dwTime still read 0 if the exception came before they were set.
            Try
                l_IdleDetector_LastError &= ", tc=" & tc
                l_IdleDetector_LastError &= ", lii=" & lii.dwTime
            Catch
            End Try
        End Try

        Return minutesSinceLastAction
    End Function

    ''' <summary>
    ''' This function will return how many minutes before the system is considered idle.
    ''' </summary>
    ''' <param name="thresholdInMinutes">The duration (in minutes) without activity before
    '''  you want to consider the current status as idle.</param>
    ''' <returns>If the system is idle, this function will always return 0.</returns>
    ''' <remarks></remarks>
    Public Function Performance_MinutesUntilIdle(Optional ByVal thresholdInMinutes As Double = DEFAULT_IDLE_THRESHOLD_IN_MINUTES) As Double
        ' Remaining minutes before the threshold; with the default 15 and 6 idle minutes this is
        ' 9. Once the threshold is passed the value goes negative and the check below clamps it to
        ' 0.
        Dim minutesUntilIdle As Double = thresholdInMinutes - Performance_MinutesSinceLastAction()

        If (minutesUntilIdle < 0) OrElse ((minutesUntilIdle = 0) AndAlso (l_IdleDetector_HadError)) Then
            minutesUntilIdle = 0
        End If

        Return minutesUntilIdle
    End Function

    ''' <summary>
    ''' Reaching the threshold exactly counts as idle, so 15 idle minutes with the default threshold
    ''' returns True.
    ''' </summary>
    Public Function Performance_IsIdle(Optional ByVal thresholdInMinutes As Double = DEFAULT_IDLE_THRESHOLD_IN_MINUTES) As Boolean
        Dim isIdle As Boolean = (Performance_MinutesSinceLastAction() >= thresholdInMinutes)

        Return isIdle
    End Function

#End Region

#Region "CPU Usage"

    Public l_PerformanceCounter_ProcessorTime As System.Diagnostics.PerformanceCounter = Nothing
    ''' <summary>
    ''' This date marks that no sample has been taken yet, which forces the first call to read the
    ''' counter.
    ''' </summary>
    Public l_LastCPUUsageUTCTime As DateTime = #12/30/1899#
    Public l_LastCPUUsagePercent As Single = 0

    Public Function Performance_CPUUsagePercent() As Single
        ' The counter is read only when no sample exists or at least 1,000 ms have passed; calls
        ' in between return the cached percentage.
        If (l_LastCPUUsageUTCTime = #12/30/1899#) OrElse (DateTime.UtcNow.Subtract(l_LastCPUUsageUTCTime).TotalMilliseconds >= 1000) Then
            Try
                If l_PerformanceCounter_ProcessorTime Is Nothing Then
                    ' Created once and reused by later calls. A new counter's first NextValue has
                    ' no earlier sample to compare with and reads 0, so the first call usually
                    ' reports 0.
                    l_PerformanceCounter_ProcessorTime = New System.Diagnostics.PerformanceCounter()
                    l_PerformanceCounter_ProcessorTime.CategoryName = "Processor"
                    l_PerformanceCounter_ProcessorTime.CounterName = "% Processor Time"
                    l_PerformanceCounter_ProcessorTime.InstanceName = "_Total"
                End If
                l_LastCPUUsagePercent = l_PerformanceCounter_ProcessorTime.NextValue
                l_LastCPUUsageUTCTime = DateTime.UtcNow
            Catch ex As Exception
                ' Failure returns -1; because the timestamp is not updated, the next call tries
                ' the counter again.
                l_LastCPUUsagePercent = -1
            End Try
        End If

        Return l_LastCPUUsagePercent
    End Function
#End Region

#Region "Memory Usage"
    Public Function Performance_ComputerMemoryInUse() As ULong
        Dim retval As ULong = 0

        Try
            ' This is the total physical memory minus the available physical memory.
            retval = My.Computer.Info.TotalPhysicalMemory - My.Computer.Info.AvailablePhysicalMemory
        Catch ex As Exception
            l_MemoryMonitor_HadError = True
            l_MemoryMonitor_LastError = "Exception in Performance_ComputerMemoryInUse: " & ex.Message
        End Try

        Return retval
    End Function

    Public Function Performance_ComputerPhysicalMemory() As ULong
        Dim retval As ULong = 0

        Try
            retval = My.Computer.Info.TotalPhysicalMemory
        Catch ex As Exception
            l_MemoryMonitor_HadError = True
            l_MemoryMonitor_LastError = "Exception in Performance_ComputerPhysicalMemory: " & ex.Message
        End Try

        Return retval
    End Function

    Public Function Performance_PercentComputerMemoryInUse() As Double
        Dim percentInUse As Double

        Dim totalPhysicalMemory As ULong = Performance_ComputerPhysicalMemory()
        If totalPhysicalMemory > 0 Then
            Dim memoryInUse As ULong = Performance_ComputerMemoryInUse()
            ' Ratio from 0 to 1 of in-use to total memory; 4 GB of 16 GB gives 0.25. It is 0
            ' when the total cannot be read.
            percentInUse = memoryInUse / totalPhysicalMemory
        Else
            percentInUse = 0
        End If

        Return percentInUse
    End Function

    Public Function Performance_VirtualMemoryInUse() As ULong
        Dim retval As ULong

        Dim totalPhysicalMemory As ULong = Performance_ComputerPhysicalMemory()
        ' Unlike the physical-memory readings, these two reads sit outside any Try, so their
        ' exceptions reach the caller.
        Dim currentMemoryInUse As ULong = My.Computer.Info.TotalVirtualMemory - My.Computer.Info.AvailableVirtualMemory

        ' Nonzero only when the virtual memory in use exceeds the total physical memory; either
        ' reading being 0 also gives 0.
        If (totalPhysicalMemory > 0) And (currentMemoryInUse > 0) And (currentMemoryInUse > totalPhysicalMemory) Then
            retval = currentMemoryInUse - totalPhysicalMemory
        Else
            retval = 0
        End If

        Return retval
    End Function
#End Region

#Region "Test Computer Performance"

    Private Const DEFAULT_SLEEP_LENGTH_IN_SECONDS As Double = 1.0 'seconds
    ''' <summary>
    ''' Times a call to General_Status_Sleep with the tick counter and divides elapsed seconds by
    ''' requested seconds; a 1-second request that takes 1,250 ms returns 1.25.
    ''' </summary>
    Public Function Performance_PercentComputerSleepTime(Optional ByVal sleepLengthInSeconds As Double = DEFAULT_SLEEP_LENGTH_IN_SECONDS) As Double
        Dim lastActionTickCount As Integer = System.Environment.TickCount

        General_Status_Sleep(sleepLengthInSeconds, "Sleep-testing performance...", True, False, Nothing)

        Dim secondsOfSpareTime As Double = (System.Environment.TickCount - lastActionTickCount) / 1000
        Dim percentOfTimeSpare As Double = secondsOfSpareTime / sleepLengthInSeconds

        Return percentOfTimeSpare
    End Function

    Public Function Performance_ForceGarbageCollection() As Long
        Dim memoryFreed As Long = 0

        ' Nothing is collected and 0 is returned when Status_StopImmediately(False) returns True.
        If Not Status_StopImmediately(False) Then
            Status_SetGeneralStatusText("Calling .NET garbage collection...")
            Try
                ' GetTotalMemory(False) reads the managed heap size without forcing a collection,
                ' so the before and after readings bracket only the explicit Collect and the
                ' finalizer wait.
                Dim before As Long = System.GC.GetTotalMemory(False)
                System.GC.Collect()
                Status_SetGeneralStatusText("Waiting for .NET garbage collection...")
                System.GC.WaitForPendingFinalizers()
                ' This is before minus after, so a shrinking heap gives a positive number: 50 MB
                ' falling to 30 MB returns about 20 MB.
                memoryFreed = before - System.GC.GetTotalMemory(False)
            Catch ex As Exception

            End Try

            ' Runs whether or not the collection threw. A heap that grew during the wait gives a
            ' negative result.
            Status_ClearGeneralStatusText()
        End If

        Return memoryFreed
    End Function
#End Region

#Region "Check Apps"
    Public Function Performance_CheckIfAppIsRunning(ByVal applicationName As String) As Boolean

        Dim ret As Boolean

        ' GetProcessesByName matches process names without the .exe extension; one or more matches
        ' on the local machine gives True.
        If System.Diagnostics.Process.GetProcessesByName(applicationName).GetLength(0) > 0 Then
            ret = True
        Else
            ret = False
        End If

        Return ret

    End Function
#End Region

End Module
