' Tracks the program's worker threads through one controller object per thread, kept in a shared
' registry list that is guarded by a named semaphore, together with shared counters. A controller
' is created and registered by GetNewThreadController. HandleThreadEntry marks it Waiting,
' SetStatusText moves it to Running or another state, and HandleThreadExit removes it from the
' registry. Stopping is cooperative: stop requests and timeouts only set state that the worker
' reads through StopRequested. Heavy-CPU slots are counted across all controllers, so at most
' Engine_NumberOfProcessors_ForHeavyProcessing controllers hold one at a time.
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Linq


''' <summary>
''' The constructors are Protected, so instances come from GetNewThreadController, which also
''' registers them.
''' </summary>
Class clsDPThreadController
	Protected Sub New()

		Clear()

	End Sub
	Protected Sub New(threadType As ThreadTypeEnum)

		' Clear resets the type to Unknown, so the type has to be assigned after it.
		Clear()
		m_ThreadType = threadType
		m_StatusText = "Initializing"

	End Sub

	''' <summary>
	''' Puts the controller back in the unregistered Initialized state with no work unit, no stop
	''' flag and no timeout.
	''' </summary>
	Protected Sub Clear()

		m_State = StateEnum.Initialized
		m_ThreadType = ThreadTypeEnum.Unknown
		m_StopRequested = False
		m_StatusText = ""

		m_AssociatedWorkUnit = Nothing

		' The OLE Automation zero date marks "no timeout"; HasTimedOut, ClearTimeout and the
		' timeout getters all test for this same value.
		m_TimeoutUTCTime = Date.FromOADate(0)

		m_HeavyCPUState = HeavyCPUStateEnum.None

	End Sub

	Private m_ThreadType As ThreadTypeEnum
	Private m_State As StateEnum
	Private m_StopRequested As Boolean
	Private m_AssociatedWorkUnit As clsDPWorkUnit

	Public Property AssociatedWorkUnit() As clsDPWorkUnit
		Get
			Return m_AssociatedWorkUnit
		End Get
		Set(value As clsDPWorkUnit)
			m_AssociatedWorkUnit = value
		End Set
	End Property

	Private m_StatusText As String

	Private m_TimeoutUTCTime As DateTime

	''' <summary>
	''' Registry of every registered controller; the shared methods below walk it while holding the
	''' list semaphore.
	''' </summary>
	Private Shared s_ThreadControllerList As List(Of clsDPThreadController) = New List(Of clsDPThreadController)
	Private Shared s_ThreadControllerListSemaphore As clsDPSemaphore = New clsDPSemaphore("Thread Controller List", 60)
	''' <summary>
	''' The first counter counts registered ProcessWork controllers in the Running state, the second
	''' counts all registered ProcessWork controllers, and the third counts heavy-CPU slots
	''' currently held.
	''' </summary>
	Private Shared s_WorkUnitActiveThreadCount As Integer = 0
	Private Shared s_WorkUnitThreadCount As Integer = 0
	Private Shared s_HeavyCPUCount As Integer = 0

	''' <summary>
	''' Each value indexes the four parallel arrays below by position, and NumberOfThreadTypes
	''' equals their length of 17, so a new type needs an entry at the same position in every array.
	''' </summary>
	Public Enum ThreadTypeEnum As Integer
		Unknown = 0
		BackgroundTimer
		ProcessWork
		CleanData
		CalculatePotential
		DeleteObjects
		EvolveTasks
		GarbageCollection
		GenerateTasks
		ImportData
		MonitorAlerts
		UpdateCleaningStatistics
		UpdateProcessingLists
		UpdateScores
		UpdateSearchTree
		RunProduction
		Maintenance
		NumberOfThreadTypes
	End Enum

	Public Shared ThreadTypeEnumBriefString() As String =
	{"Thread", "Manager", "Processor", "Cleaner", "Estimator", "Deleter", "Evolver", "Freer", "Generator",
	 "Importer", "Monitor", "Analyzer", "Initializer", "Propagator", "TreeUpdater", "Producer", "Maintainer"}

	Public Shared ThreadTypeEnumDescriptionString() As String =
	{"Thread", "Manager", "Processor", "Cleaning Data", "Estimating Potential", "Deleting Unused Objects", "Evolving Tasks", "Freeing Storage",
	 "Generating New Tasks", "Importing Data", "Monitoring Alerts", "Updating Cleaning Statistics", "Initializer", "Propagating Scores", "Updating Search Tree",
	 "Running Production", "Performing Maintenance"}

	Public Shared ThreadTypeEnumSymbol() As String =
	{"x", "m", "p", "C", "S", "d", "E", "F", "G", "I", "M", "A", "i", "P", "T", "R", "Z"}

	''' <summary>
	''' Every flagged type has its own power of two, while Unknown, BackgroundTimer, ProcessWork and
	''' UpdateProcessingLists have 0 and so are ignored by ActiveThreadFlags and by
	''' HaveActiveThreads without includeInvisible.
	''' </summary>
	Public Shared ThreadTypeEnumFlag() As Integer =
		{0, 0, 0, 1, 2, 4,
		 8, 2048, 16, 32, 64, 128,
		 0, 256, 512, 1024, 4096}

	''' <summary>
	''' Normal lifecycle: Initialized, then Registered, then Waiting, then Running, then
	''' Deregistered; Reuse returns a Deregistered controller to Registered.
	''' </summary>
	Public Enum StateEnum As Integer
		Initialized
		Registered
		Waiting
		Running
		Deregistered
	End Enum

	Public Enum HeavyCPUStateEnum As Integer
		None
		Waiting
		Running
	End Enum
	Private m_HeavyCPUState As HeavyCPUStateEnum
	''' <summary>
	''' Takes a heavy-CPU slot when the shared count is below the limit; a controller already
	''' Running returns True without taking a second slot. For example, with a limit of 2 and two
	''' holders, a third caller marks itself Waiting, sleeps through General_Status_Sleep and
	''' retries until a ReleaseHeavyCPU drops the count to 1. Failing to get the semaphore, or an
	''' exception, ends the loop at once with False.
	''' </summary>
	Public Function RequestStartHeavyCPU(Optional sleepUntilCanStart As Boolean = True) As Boolean
		Dim result As Boolean = True
		Dim retry As Boolean = True
		Dim fatalError As Boolean = False
		While retry
			retry = False
			If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
				Try
					If m_HeavyCPUState <> HeavyCPUStateEnum.Running Then
						If s_HeavyCPUCount < Engine_NumberOfProcessors_ForHeavyProcessing() Then
							s_HeavyCPUCount += 1
							m_HeavyCPUState = HeavyCPUStateEnum.Running
							result = True
						Else
							result = False
						End If
					End If
				Catch ex As Exception
					result = False
					fatalError = True
				Finally
					s_ThreadControllerListSemaphore.Release()
				End Try
			Else
				result = False
				fatalError = True
			End If
			If result = False AndAlso fatalError = False Then
				' Retrying stops once a stop is requested or the timeout passes, so a stopping
				' thread never blocks here.
				If sleepUntilCanStart AndAlso StopRequested(True) = False Then
					retry = True
					m_HeavyCPUState = HeavyCPUStateEnum.Waiting
					General_Status_Sleep(1, "", False, False, Nothing)
				End If
			End If
		End While

		' A caller that gave up is put back to None so that it is not left looking like a waiter.
		If m_HeavyCPUState = HeavyCPUStateEnum.Waiting Then
			m_HeavyCPUState = HeavyCPUStateEnum.None
		End If

		If fatalError = True Then
			result = False
		End If

		Return result
	End Function

	''' <summary>
	''' Gives back a slot only if this controller holds one; otherwise it returns True and changes
	''' nothing. Each successful RequestStartHeavyCPU therefore needs exactly one matching call.
	''' </summary>
	Public Function ReleaseHeavyCPU() As Boolean
		Dim result As Boolean = True
		If m_HeavyCPUState = HeavyCPUStateEnum.Running Then
			If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
				Try
					s_HeavyCPUCount -= 1
					m_HeavyCPUState = HeavyCPUStateEnum.None
				Catch ex As Exception
					result = False
				Finally
					s_ThreadControllerListSemaphore.Release()
				End Try
			Else
				result = False
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' Only sets the flag, which the worker must read through StopRequested; it has no effect once
	''' the controller is Deregistered.
	''' </summary>
	Public Function RequestStop() As Boolean
		Dim result As Boolean = True
		If m_State <> StateEnum.Deregistered Then
			m_StopRequested = True
		End If

		Return result
	End Function

	''' <summary>
	''' Clears any old stop flag before registering again; a controller that is still registered
	''' stays as it is, and the call returns True.
	''' </summary>
	Public Function Reuse() As Boolean
		m_StopRequested = False
		Return Register()
	End Function

	''' <summary>
	''' Registers only from Initialized or Deregistered, and the Contains check keeps a controller
	''' from being listed twice.
	''' </summary>
	Private Function Register() As Boolean
		Dim result As Boolean = True
		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				If m_State = StateEnum.Initialized OrElse m_State = StateEnum.Deregistered Then
					If Not s_ThreadControllerList.Contains(Me) Then
						s_ThreadControllerList.Add(Me)
						If m_ThreadType = ThreadTypeEnum.ProcessWork Then
							s_WorkUnitThreadCount += 1
						End If
						m_State = StateEnum.Registered
					Else
						result = False
					End If
				End If
			Catch ex As Exception
				result = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			result = False
		End If

		Return result
	End Function

	''' <summary>
	''' Any heavy slot is released first, outside the list semaphore, because ReleaseHeavyCPU takes
	''' that same semaphore itself.
	''' </summary>
	Private Function Deregister() As Boolean
		Dim result As Boolean = True
		If m_HeavyCPUState = HeavyCPUStateEnum.Running Then
			ReleaseHeavyCPU()
		End If

		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				If m_State = StateEnum.Registered OrElse IsRunningOrWaiting Then
					If s_ThreadControllerList.Contains(Me) Then
						s_ThreadControllerList.Remove(Me)
						If m_ThreadType = ThreadTypeEnum.ProcessWork AndAlso s_WorkUnitThreadCount > 0 Then
							s_WorkUnitThreadCount -= 1
						End If
						' Decrements the active count only when the controller is still Running,
						' matching the increment in SetStatusText; both counters stop at zero.
						If m_ThreadType = ThreadTypeEnum.ProcessWork AndAlso m_State = StateEnum.Running AndAlso s_WorkUnitActiveThreadCount > 0 Then
							s_WorkUnitActiveThreadCount -= 1
						End If
						m_State = StateEnum.Deregistered
					Else
						result = False
					End If
				Else
					result = False
				End If
			Catch ex As Exception
				result = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			result = False
		End If

		Return result
	End Function

	''' <summary>
	''' The result of Register is ignored, so the returned controller is Registered only if
	''' registration succeeded.
	''' </summary>
	Public Shared Function GetNewThreadController(threadType As ThreadTypeEnum) As clsDPThreadController
		Dim newThread As clsDPThreadController = New clsDPThreadController(threadType)
		newThread.Register()

		Return newThread
	End Function

	''' <summary>
	''' Call when the thread body starts. It returns False if the controller is already Waiting or
	''' Running, and it does not check that the controller is registered.
	''' </summary>
	Public Function HandleThreadEntry() As Boolean
		Dim result As Boolean = True

		If IsRunningOrWaiting Then
			result = False
		Else
			m_State = StateEnum.Waiting
		End If

		Return result
	End Function

	''' <summary>
	''' Only a controller that went through HandleThreadEntry is deregistered; one that is only
	''' Registered gets False and stays in the registry.
	''' </summary>
	Public Function HandleThreadExit() As Boolean
		Dim result As Boolean = True

		If IsRunningOrWaiting Then
			result = Deregister()
		Else
			result = False
		End If

		Return result
	End Function

	''' <summary>
	''' A controller with no timeout never times out; otherwise the deadline is compared against the
	''' current UTC time.
	''' </summary>
	Public ReadOnly Property HasTimedOut As Boolean
		Get
			Return (m_TimeoutUTCTime <> Date.FromOADate(0) AndAlso
					DateTime.UtcNow > m_TimeoutUTCTime)
		End Get
	End Property

	Public ReadOnly Property IsInUse As Boolean
		Get
			Return (m_State <> StateEnum.Deregistered)
		End Get
	End Property

	Public ReadOnly Property IsRunning As Boolean
		Get
			Return m_State = StateEnum.Running
		End Get
	End Property

	Public ReadOnly Property IsRunningOrWaiting As Boolean
		Get
			Return m_State = StateEnum.Waiting OrElse m_State = StateEnum.Running
		End Get
	End Property

	Public ReadOnly Property IsWaiting As Boolean
		Get
			Return m_State = StateEnum.Waiting
		End Get
	End Property

	''' <summary>
	''' Brief name looked up by thread type, such as "Processor" for ProcessWork.
	''' </summary>
	Public ReadOnly Property Name As String
		Get
			Return ThreadTypeEnumBriefString(m_ThreadType)
		End Get
	End Property

	''' <summary>
	''' Adds up the flag of every registered controller, which matches a bitwise OR only while each
	''' flagged type has at most one controller. If the semaphore cannot be taken, the method
	''' reports the failure and returns 0.
	''' </summary>
	Public Shared Function ActiveThreadFlags() As Integer
		Dim result As Integer = 0
		Dim retVal As Boolean = True

		result = 0
		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				For Each nextController As clsDPThreadController In s_ThreadControllerList

					result += ThreadTypeEnumFlag(nextController.m_ThreadType)

				Next

			Catch ex As Exception
				retVal = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			retVal = False
		End If

		General_GenerateFailMessage(retVal, System.Reflection.MethodInfo.GetCurrentMethod, "", "")

		Return result
	End Function

	''' <summary>
	''' Names only the first controller in the list, which is the earliest still-registered one.
	''' </summary>
	Public Shared Function ActiveThreadReport() As String
		Dim result As String = ""
		Dim retVal As Boolean = True

		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				If s_ThreadControllerList.Count = 0 Then
					result = "No threads running."
				Else
					result = s_ThreadControllerList.Count & " threads running, including " & s_ThreadControllerList(0).Name & "."
				End If
			Catch ex As Exception
				retVal = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			retVal = False
		End If

		General_GenerateFailMessage(retVal, System.Reflection.MethodInfo.GetCurrentMethod, "", "")

		Return result
	End Function

	''' <summary>
	''' Collects the work units of all controllers except CalculatePotential ones; if the semaphore
	''' cannot be taken, the list comes back empty.
	''' </summary>
	Public Shared Function ActiveWorkUnitList() As List(Of clsDPWorkUnit)
		Dim result As List(Of clsDPWorkUnit) = New List(Of clsDPWorkUnit)
		Dim retVal As Boolean = True

		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				For Each nextController As clsDPThreadController In s_ThreadControllerList

					If nextController.m_ThreadType <> ThreadTypeEnum.CalculatePotential AndAlso nextController.AssociatedWorkUnit IsNot Nothing Then
						result.Add(nextController.AssociatedWorkUnit)
					End If

				Next

			Catch ex As Exception
				retVal = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			retVal = False
		End If

		General_GenerateFailMessage(retVal, System.Reflection.MethodInfo.GetCurrentMethod, "", "")

		Return result
	End Function

	''' <summary>
	''' Without the exclusion, the count is read without taking the semaphore. With it, any count
	''' above 1 gives False. An empty list gives True, and a single controller gives True only if it
	''' is Maintenance.
	''' </summary>
	Public Shared Function AllThreadsStopped(Optional excludeMaintenanceThread As Boolean = False) As Boolean
		Dim result As Boolean

		If excludeMaintenanceThread = False Then
			result = (s_ThreadControllerList.Count = 0)
		Else
			If s_ThreadControllerList.Count > 1 Then
				result = False
			Else
				result = False
				If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
					Try
						result = True
						For Each logCurrentController As clsDPThreadController In s_ThreadControllerList
							If logCurrentController.m_ThreadType <> ThreadTypeEnum.Maintenance Then
								result = False
							End If
						Next
					Catch ex As Exception
						' Leave false
					Finally
						s_ThreadControllerListSemaphore.Release()
					End Try
				End If
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' Clears only the flags; a controller whose timeout has passed still reports StopRequested.
	''' </summary>
	Public Shared Function ClearAllThreadsStop() As Boolean
		Dim result As Boolean = True
		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				For Each logCurrentController As clsDPThreadController In s_ThreadControllerList
					If logCurrentController.m_StopRequested Then
						logCurrentController.m_StopRequested = False
					End If
				Next
			Catch ex As Exception
				result = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			result = False
		End If

		Return result
	End Function

	''' <summary>
	''' Any Running ProcessWork controller counts as active. Otherwise includeInvisible counts every
	''' registered controller, while the default counts only types with a nonzero flag, so
	''' Registered or Waiting ProcessWork controllers are invisible here.
	''' </summary>
	Public Shared Function HaveActiveThreads(Optional includeInvisible As Boolean = False) As Boolean
		Dim result As Boolean
		Dim retVal As Boolean = True

		If s_WorkUnitActiveThreadCount > 0 Then
			result = True
		Else
			If includeInvisible Then
				result = s_ThreadControllerList.Count > 0
			Else
				result = False
				If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
					Try
						For Each logCurrentController As clsDPThreadController In s_ThreadControllerList
							If ThreadTypeEnumFlag(logCurrentController.m_ThreadType) > 0 Then
								result = True
								Exit For
							End If
						Next
					Catch ex As Exception
						retVal = False
					Finally
						s_ThreadControllerListSemaphore.Release()
					End Try
				Else
					retVal = False
				End If
			End If
		End If

		General_GenerateFailMessage(retVal, System.Reflection.MethodInfo.GetCurrentMethod, "", "")

		Return result
	End Function

	''' <summary>
	''' Returns -1 on failure, so callers can tell failure apart from zero accelerator threads.
	''' </summary>
	Public Shared Function NumberOfActiveAcceleratorThreads(Optional includePreActive As Boolean = False) As Integer
		Dim result As Integer = 0
		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				For Each logCurrentController As clsDPThreadController In s_ThreadControllerList
					If logCurrentController.m_ThreadType = ThreadTypeEnum.ProcessWork AndAlso
						logCurrentController.m_AssociatedWorkUnit IsNot Nothing AndAlso
						logCurrentController.m_AssociatedWorkUnit.IsUsingAccelerator(includePreActive) Then
						result += 1
					End If
				Next
			Catch ex As Exception
				result = -1
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			result = -1
		End If

		Return result
	End Function

	''' <summary>
	''' Walks ProcessWork controllers not already stopping, in registry order, keeps the first
	''' maxThreads and flags the rest. For example, with five such controllers and maxThreads 3, the
	''' fourth and fifth are flagged; a value of 0 or less flags all of them. Controllers already
	''' stopping do not use up the quota.
	''' </summary>
	Public Shared Function ReduceWorkThreads(maxThreads As Integer) As Boolean
		Dim result As Boolean = True
		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				Dim actualThreads As Integer = 0
				For Each logCurrentController As clsDPThreadController In s_ThreadControllerList
					If logCurrentController.m_ThreadType = ThreadTypeEnum.ProcessWork AndAlso logCurrentController.m_StopRequested = False Then
						actualThreads += 1
						If actualThreads > maxThreads Then
							logCurrentController.m_StopRequested = True
						End If
					End If
				Next
			Catch ex As Exception
				result = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			result = False
		End If

		Return result
	End Function

	Public Shared Function RequestAllThreadsStop(Optional excludeMaintenanceThread As Boolean = False) As Boolean
		Dim result As Boolean = True
		If s_ThreadControllerListSemaphore.WaitOne(System.Reflection.MethodInfo.GetCurrentMethod, "", False) Then
			Try
				For Each logCurrentController As clsDPThreadController In s_ThreadControllerList
					' With excludeMaintenanceThread set, Maintenance controllers are skipped and
					' every other type is flagged.
					If logCurrentController.m_ThreadType <> ThreadTypeEnum.Maintenance OrElse excludeMaintenanceThread = False Then
						If logCurrentController.m_StopRequested = False Then
							logCurrentController.m_StopRequested = True
						End If
					End If
				Next
			Catch ex As Exception
				result = False
			Finally
				s_ThreadControllerListSemaphore.Release()
			End Try
		Else
			result = False
		End If

		Return result
	End Function

	''' <summary>
	''' The optional yield gives other threads a turn before the check. A passed timeout also counts
	''' as a stop request.
	''' </summary>
	Public ReadOnly Property StopRequested(Optional yieldProcessingBeforeCheck As Boolean = False) As Boolean
		Get
			If yieldProcessingBeforeCheck Then
				Thread.Sleep(0)
				Thread.Yield()
			End If

			Return (m_StopRequested OrElse HasTimedOut)
		End Get
	End Property

	''' <summary>
	''' Both counters are read without taking the semaphore.
	''' </summary>
	Public Shared ReadOnly Property WorkUnitActiveThreadCount() As Integer
		Get
			Return s_WorkUnitActiveThreadCount
		End Get
	End Property

	Public Shared ReadOnly Property WorkUnitThreadCount() As Integer
		Get
			Return s_WorkUnitThreadCount
		End Get
	End Property

	''' <summary>
	''' Reads 0 when no timeout is set, and reads negative once the deadline has passed. Setting 5
	''' puts the deadline five minutes after now; setting 0 puts it at now, so HasTimedOut turns
	''' true almost at once.
	''' </summary>
	Public Property TimeoutMinutesRemaining() As Double
		Get
			Return If(m_TimeoutUTCTime = #12/30/1899#, 0, (m_TimeoutUTCTime - Date.UtcNow).TotalMinutes)
		End Get
		Set(value As Double)
			m_TimeoutUTCTime = DateTime.UtcNow.AddMinutes(value)
		End Set
	End Property

	Public Property TimeoutSecondsRemaining() As Double
		Get
			Return If(m_TimeoutUTCTime = #12/30/1899#, 0, (m_TimeoutUTCTime - Date.UtcNow).TotalSeconds)
		End Get
		Set(value As Double)
			m_TimeoutUTCTime = DateTime.UtcNow.AddSeconds(value)
		End Set
	End Property

	''' <summary>
	''' Compared with DateTime.UtcNow, so the value is expected to be in UTC.
	''' </summary>
	Public Property TimeoutUTCTime() As DateTime
		Get
			Return m_TimeoutUTCTime
		End Get
		Set(value As DateTime)
			m_TimeoutUTCTime = value
		End Set
	End Property

	Public Sub ClearTimeout()
		m_TimeoutUTCTime = Date.FromOADate(0)
	End Sub

	''' <summary>
	''' Returns the previous text through oldText. Because newState defaults to Running, a plain
	''' status update also marks the thread Running. For a ProcessWork controller, moving from
	''' Waiting to Running adds 1 to the active count, and a later call with Waiting takes it off
	''' again, never going below zero.
	''' </summary>
	Public Sub SetStatusText(newText As String, Optional ByRef oldText As String = "", Optional newState As StateEnum = StateEnum.Running)

		oldText = m_StatusText
		m_StatusText = newText

		If m_State <> newState Then
			If m_ThreadType = ThreadTypeEnum.ProcessWork Then
				If newState = StateEnum.Running Then
					If Not IsRunning Then
						s_WorkUnitActiveThreadCount += 1
					End If
				Else
					If IsRunning Then
						If s_WorkUnitActiveThreadCount > 0 Then
							s_WorkUnitActiveThreadCount -= 1
						End If
					End If
				End If
			End If
			m_State = newState
		End If

	End Sub

End Class
