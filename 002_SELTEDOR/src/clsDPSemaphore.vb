Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Data.SqlClient

#Region "Semaphore"

''' <summary>
''' Throttles access to group of objects
''' </summary>
Public Class clsDPSemaphore
	Private Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)

	Public Const SPINSECONDS_DEFAULT As Integer = 60
	Public Const SPINSECONDS_DEFAULT_STORAGEWRITE As Integer = 300
	Private m_Semaphore As New System.Threading.Semaphore(1, 1)
	''' <summary>
	''' 0 means no thread holds the lock. Both WaitOne paths treat it as free.
	''' </summary>
	Private m_HeldByThreadID As Integer = 0
	Private m_HeldByThreadName As String = ""
	Private m_HeldByLabel As String = "" 'For debugging
	Private m_HeldByCounter As Integer = 0
	''' <summary>
	''' This value marks "no start time". UpdateHeldByReportString omits " since" when it sees it,
	''' and Release resets to it.
	''' </summary>
	Private m_HeldByStartUTCTime As System.DateTime = New DateTime(599264352000000000)
	Private m_SpinLoopSemaphore As New System.Threading.Semaphore(1, 1)
	Private m_HeldByReportString As String = ""
	Private m_Name As String = ""
	Private m_SpinSeconds As Integer = 0
	Private m_PendingSpinMessage As String = ""
	Private m_PendingSpinMessageUTCTime As System.DateTime = New DateTime(599264352000000000)

	Private m_WaitingCount As Integer = 0
	'Just keep one waiting ID to consume minimal amount of resources
	Private m_SampleWaitingThreadID As Integer = 0
	Private m_MainThreadIsWaiting As Boolean = False
	Private m_MainThreadWaitingLabel As String = ""

	''' <summary>
	''' Constructor
	''' </summary>
	Public Sub New(ByVal semaphoreName As String, Optional ByVal spinSeconds As Integer = SPINSECONDS_DEFAULT)
		m_Name = semaphoreName
		m_SpinSeconds = spinSeconds
	End Sub

	''' <summary>
	''' Count
	''' </summary>
	Public ReadOnly Property Count As Integer
		Get
			Return m_HeldByCounter
		End Get
	End Property

	''' <summary>
	''' String indicating who has the semaphore
	''' </summary>
	Public ReadOnly Property HeldByReportString As String
		Get
			Return m_HeldByReportString
		End Get
	End Property

	''' <summary>
	''' Returns true if the semaphore is held by the current thread
	''' </summary>
	Public ReadOnly Property HeldByCurrentThread As Boolean
		Get
			Return m_HeldByThreadID = CurrentThreadID()
		End Get
	End Property

	''' <summary>
	''' Current holder of the semaphore
	''' </summary>
	Public ReadOnly Property HeldByThreadID As Long
		Get
			Return m_HeldByThreadID
		End Get
	End Property

	''' <summary>
	''' If the main thread is waiting for this lock, this holds the reason why.
	''' </summary>
	Public ReadOnly Property MainThreadWaitingLabel As String
		Get
			Return m_MainThreadWaitingLabel
		End Get
	End Property
	''' <summary>
	''' Returns true if the main thread is waiting for this lock
	''' </summary>
	Public ReadOnly Property IsMainThreadWaiting As Boolean
		Get
			Return m_MainThreadIsWaiting
		End Get
	End Property

	''' <summary>
	''' Returns true if the lock is held
	''' </summary>
	Public ReadOnly Property IsWaiting As Boolean
		Get
			' True whenever the lock is held, even if no thread waits.
			Return m_HeldByCounter >= 1
		End Get
	End Property

	''' <summary>
	''' Name of the semaphore
	''' </summary>
	Public ReadOnly Property Name As String
		Get
			Return m_Name
		End Get
	End Property

	''' <summary>
	''' Reports on the usage of the semaphore (if held by another)
	''' </summary>
	Public ReadOnly Property ReportString As String
		Get
			Dim result As String = m_Name & m_HeldByReportString
			' Only one waiting thread ID is kept, hence "like" when several wait.
			If m_WaitingCount > 1 Then
				result &= " w/" & m_WaitingCount & " waiting like #" & m_SampleWaitingThreadID
			ElseIf m_WaitingCount = 1 Then
				result &= " w/" & m_WaitingCount & " waiting #" & m_SampleWaitingThreadID
			End If
			Return result
		End Get
	End Property

	''' <summary>
	''' Reports on the usage of the semaphore (if held by another)
	''' </summary>
	Public ReadOnly Property ReportUsage(Optional ByVal ownerName As String = "") As String
		Get
			Dim result As String
			' Returns "" when the lock is free, so results can be joined without separators.
			If IsWaiting Then
				result = "; "
				If ownerName <> "" Then result &= ownerName & ":"
				result &= ReportString
			Else
				result = ""
			End If
			Return result
		End Get
	End Property

	''' <summary>
	''' Total number of seconds to wait for a lock before taking it from the holder
	''' </summary>
	Public Property SpinSeconds As Integer
		Get
			Return m_SpinSeconds
		End Get
		Set(value As Integer)
			m_SpinSeconds = value
		End Set
	End Property

	''' <summary>
	''' Update reporting messages
	''' </summary>
	Public Sub UpdateHeldByReportString()
		If m_HeldByCounter > 0 Then
			m_HeldByReportString = "(Held By " & m_HeldByThreadName & " #" & m_HeldByThreadID
			If m_HeldByCounter > 1 Then
				m_HeldByReportString &= "(" & m_HeldByCounter & " times)"
			End If
			If m_HeldByLabel <> "" Then
				m_HeldByReportString &= ":" & m_HeldByLabel
			End If
			If m_HeldByStartUTCTime <> New DateTime(599264352000000000) Then
				m_HeldByReportString &= " since UTC" & m_HeldByStartUTCTime
			End If
			m_HeldByReportString &= ")"
		Else
			m_HeldByReportString = "(Available)"
		End If
	End Sub

	''' <summary>
	''' Wait for the lock
	''' </summary>
	Public Function WaitOne(ByVal methodBase As MethodBase, Optional ByVal additionalLabel As String = "", Optional ByVal failIfWaitRequired As Boolean = False) As Boolean
		Dim label As String
		If methodBase IsNot Nothing Then
			If methodBase.ReflectedType Is Nothing Then
				label = "noref." & methodBase.Name
			Else
				label = methodBase.ReflectedType.Name & "." & methodBase.Name
			End If
		Else
			label = "nobase"
		End If
		If additionalLabel <> "" Then
			label &= "(" & additionalLabel & ")"
		End If
		Return WaitOne(label, failIfWaitRequired)
	End Function

	''' <summary>
	''' Wait for the lock
	''' </summary>
	Public Function WaitOne(Optional ByVal label As String = "", Optional ByVal failIfWaitRequired As Boolean = False) As Boolean
		Dim result As Boolean = True

		' Spin mode: m_SpinLoopSemaphore only guards the state fields for short periods, and
		' waiters poll. m_Semaphore is not used on this path. Release picks its path from the
		' current m_SpinSeconds, so the value should not change while the lock is held.
		If m_SpinSeconds > 0 Then
			Dim isSemaphoreHeld As Boolean = False
			m_SpinLoopSemaphore.WaitOne()
			Try
				isSemaphoreHeld = True
				If HeldByCurrentThread Then
					'This is an extra grab of the semaphore by the same thread
					m_HeldByCounter += 1
					Return True
				ElseIf m_HeldByThreadID = 0 Then
					'Time to update who has the semaphore
					m_HeldByThreadID = CurrentThreadID()
					' The sample waiting ID is cleared when that thread becomes the holder, so it
					' is not reported as both.
					If m_SampleWaitingThreadID = m_HeldByThreadID Then m_SampleWaitingThreadID = 0
					If m_MainThreadIsWaiting AndAlso IsMainThread(0) Then
						m_MainThreadIsWaiting = False
						m_MainThreadWaitingLabel = ""
					End If
					m_HeldByThreadName = ThreadName(m_HeldByThreadID)
					m_HeldByCounter = 1
					m_HeldByLabel = label
					m_HeldByStartUTCTime = DateTime.UtcNow
					UpdateHeldByReportString()
					Return True
				ElseIf failIfWaitRequired Then
					' Fails without being counted as a waiter and without waiting at all.
					isSemaphoreHeld = False
					m_SpinLoopSemaphore.Release()
					Return False
				End If

				'If we got to this point we are waiting, in which case update some stats
				m_SampleWaitingThreadID = CurrentThreadID()
				If IsMainThread(0) Then
					m_MainThreadIsWaiting = True
					m_MainThreadWaitingLabel = label
				End If
				' Counted as a waiter before the guard is released, so ReportString shows this
				' thread while it spins.
				m_WaitingCount += 1
				isSemaphoreHeld = False
				m_SpinLoopSemaphore.Release()

				'Wait until we are told to stop spinning
				Dim isSpinning As Boolean
				Dim currentTimeUtc As DateTime
				Dim lastHeldByThreadID As Integer
				Dim lastHeldByTime As DateTime = DateTime.UtcNow
				currentTimeUtc = lastHeldByTime
				lastHeldByThreadID = m_HeldByThreadID
				isSpinning = True
				While isSpinning
					General_Status_Sleep(0.1, "", True, False, Nothing)
					m_SpinLoopSemaphore.WaitOne()
					Try
						isSemaphoreHeld = True
						If m_HeldByThreadID = 0 Then
							'Semaphore free now, let's hold it!
							'Update the fact I'm no longer waiting
							m_WaitingCount -= 1
							'Recreate the logic above to hold the semaphore
							m_HeldByThreadID = CurrentThreadID()
							'Update who has the semaphore
							If m_SampleWaitingThreadID = m_HeldByThreadID Then m_SampleWaitingThreadID = 0
							If m_MainThreadIsWaiting AndAlso IsMainThread(0) Then
								m_MainThreadIsWaiting = False
								m_MainThreadWaitingLabel = ""
							End If
							m_HeldByThreadName = ThreadName(m_HeldByThreadID)
							m_HeldByCounter = 1
							m_HeldByLabel = label
							m_HeldByStartUTCTime = DateTime.UtcNow
							UpdateHeldByReportString()
							isSpinning = False
						ElseIf m_HeldByThreadID <> lastHeldByThreadID OrElse lastHeldByTime < m_HeldByStartUTCTime Then
							lastHeldByTime = m_HeldByStartUTCTime
							lastHeldByThreadID = m_HeldByThreadID
						ElseIf DateTime.UtcNow.Subtract(currentTimeUtc).TotalSeconds > 2 Then
							'Too long since the last check, move the clock forward by the missed time
							lastHeldByTime = lastHeldByTime.AddSeconds(DateTime.UtcNow.Subtract(currentTimeUtc).TotalSeconds)
							lastHeldByThreadID = m_HeldByThreadID
							currentTimeUtc = DateTime.UtcNow
						Else
							currentTimeUtc = DateTime.UtcNow
							' Takeover rule: the same holder has kept the lock, with no fresh
							' acquire seen, for more than m_SpinSeconds since the baseline time.
							' With the default 60, a waiter takes the lock about 60 seconds after
							' it started watching the current hold.
							If DateTime.UtcNow.Subtract(lastHeldByTime).TotalSeconds > m_SpinSeconds Then
								'Spin time has been passed, we need to take over the lock
								'Immediately hold the lock as this thread and keep the message for later
								Dim heldByThreadName As String = ThreadName(0)
								' Captured before the holder fields are overwritten below, so the
								' message and new label describe the previous holder.
								Dim holderReport As String = HeldByReportString
								' The takeover is not logged here. The message is kept and logged
								' later by Release, when a thread that no longer owns the lock
								' tries to release it.
								m_PendingSpinMessage = m_Name & " semaphore stolen by " & heldByThreadName & " #" & CurrentThreadID() & ":" & label & " after " & FormatTimeSpan(lastHeldByTime, DateTime.UtcNow, False) & " from " & holderReport & "."
								m_PendingSpinMessageUTCTime = DateTime.UtcNow
								'Update the fact I'm no longer waiting
								m_WaitingCount -= 1
								'Hold the semaphore
								m_HeldByThreadID = CurrentThreadID()
								'Update who has the semaphore
								If m_SampleWaitingThreadID = m_HeldByThreadID Then m_SampleWaitingThreadID = 0
								If m_MainThreadIsWaiting AndAlso IsMainThread(0) Then
									m_MainThreadIsWaiting = False
									m_MainThreadWaitingLabel = ""
								End If
								m_HeldByThreadName = heldByThreadName
								m_HeldByCounter = 1
								' Repeated takeovers nest each old report inside the new label.
								' This keeps the first 500 characters and the " since " timestamp
								' part, so the label stays bounded but still shows when the hold
								' began.
								If holderReport.Length > 500 Then
									Dim sinceIndex As Integer = holderReport.IndexOf(" since ")
									If sinceIndex > -1 AndAlso sinceIndex > 500 Then holderReport = holderReport.Substring(0, 500) & "..." & holderReport.Substring(sinceIndex)
								End If
								m_HeldByLabel = label & " STOLEN FROM " & holderReport
								m_HeldByStartUTCTime = DateTime.UtcNow
								UpdateHeldByReportString()
								isSpinning = False
							End If
						End If
					Finally
						isSemaphoreHeld = False
						m_SpinLoopSemaphore.Release()
					End Try
				End While
			Finally
				' isSemaphoreHeld tracks whether this thread still has the guard. Every path,
				' including the Return inside the Try, then releases the guard exactly once.
				If isSemaphoreHeld Then
					m_SpinLoopSemaphore.Release()
				End If
			End Try
		Else
			If HeldByCurrentThread Then
				'This is an extra grab of the semaphore by the same thread
				m_HeldByCounter += 1
			Else
				'Update some stats for the semaphore
				m_SampleWaitingThreadID = CurrentThreadID()
				If IsMainThread(0) Then
					m_MainThreadIsWaiting = True
					m_MainThreadWaitingLabel = label
				End If
				Interlocked.Increment(m_WaitingCount)
				' Blocks with no timeout. In this mode a holder that keeps the lock is never taken
				' over.
				m_Semaphore.WaitOne()
				Interlocked.Decrement(m_WaitingCount)
				m_HeldByThreadID = CurrentThreadID()
				If m_SampleWaitingThreadID = m_HeldByThreadID Then m_SampleWaitingThreadID = 0
				If m_MainThreadIsWaiting AndAlso IsMainThread(0) Then
					m_MainThreadIsWaiting = False
					m_MainThreadWaitingLabel = ""
				End If
				m_HeldByThreadName = ThreadName(m_HeldByThreadID)
				m_HeldByCounter = 1
				m_HeldByLabel = label
				m_HeldByStartUTCTime = DateTime.UtcNow
			End If
			UpdateHeldByReportString()
		End If
		Return result
	End Function

	''' <summary>
	''' Release the lock and prevent updates from the holder of the lock
	''' </summary>
	Public Function Release() As Boolean
		Dim result As Boolean = True
		Dim failureMessage As String = ""
		Dim anotherThread As Boolean = False
		If m_SpinSeconds > 0 Then
			m_SpinLoopSemaphore.WaitOne()
			Try
				If HeldByCurrentThread Then
					'Released from this thread, update the number of holds
					If m_HeldByCounter > 0 Then m_HeldByCounter -= 1
					If m_HeldByCounter = 0 Then
						m_HeldByThreadID = 0
						m_HeldByThreadName = ""
						m_HeldByLabel = ""
						m_HeldByStartUTCTime = New DateTime(599264352000000000)
						UpdateHeldByReportString()
					Else
						Return True
					End If
				Else
					anotherThread = True
					result = False
				End If
			Finally
				m_SpinLoopSemaphore.Release()
			End Try
		ElseIf HeldByCurrentThread Then
			'Released from this thread, update the number of holds
			If m_HeldByCounter > 0 Then m_HeldByCounter -= 1
			If m_HeldByCounter = 0 Then
				m_HeldByThreadID = 0
				m_HeldByThreadName = ""
				m_HeldByLabel = ""
				m_HeldByStartUTCTime = New DateTime(599264352000000000)
				UpdateHeldByReportString()
				' The underlying semaphore is released only when the outermost hold ends. Its
				' maximum count is 1, so a second Release would throw SemaphoreFullException.
				m_Semaphore.Release()
			Else
				UpdateHeldByReportString()
			End If
		Else
			anotherThread = True
			result = False
		End If
		If anotherThread Then
			'Log that another thread attempted to release rather than this thread
			If m_PendingSpinMessage <> "" Then
				General_GenerateMessage("Deferred message from UTC " & m_PendingSpinMessageUTCTime & ": " & m_PendingSpinMessage, clsDPMessage.MessageSeverity.Severity_Warning, Nothing)
				m_PendingSpinMessage = ""
			End If
			Dim currentThreadName As String = ThreadName(0)
			failureMessage = m_Name & " semaphore failed release by " & currentThreadName & " (" & CurrentThreadID() & ") when "
			If m_HeldByThreadID <> 0 Then
				failureMessage &= "owned by " & m_HeldByThreadName & " (" & m_HeldByThreadID & ") with count " & m_HeldByCounter & "."
			Else
				failureMessage &= "not owned."
			End If
			If failureMessage <> "" Then
				General_GenerateMessage(failureMessage, clsDPMessage.MessageSeverity.Severity_Warning, Nothing)
			End If
			result = False
		End If
		Return result
	End Function

End Class

#End Region
