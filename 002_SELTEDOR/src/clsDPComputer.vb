' Represents one row of the Computers table: a client machine's type, run state, display state,
' requested state, last heartbeat, CPU and processor figures, accelerator state and SMTP
' notification settings. Fields are filled from a clsDPDataSetWrapper by
' Storage_Reload_ClassSpecific and written back by Storage_Write_ClassSpecific. The mutating
' methods (SetRequestedState, HandleDelinquent, UpdateNotificationSettings, UpdateStatus) each
' take the record lock, change fields, call HandleChange and release the lock in a Finally block.
' UpdateStatus is the heartbeat: it runs only for the record whose ID equals MyComputerID and
' stamps database time, which the shared query builders compare against a five-minute window to
' separate active computers from delinquent ones. SendNotificiation builds an e-mail from the
' stored SMTP settings and starts it with SmtpClient.SendAsync, and MailClient_SendCompleted
' disposes the message and client afterwards.
Option Strict On
Option Explicit On

Imports System.Net.Mail

Friend Class clsDPComputer
	Inherits clsDPObject
	
	'Computer-specific constants
	Public Const Object_ClassNameConst As String = "clsDPComputer"
    Public Const Object_ClassFriendlyNameConst As String = "Computer"
	Public Const Storage_TableNameConst As String = "Computers"
	
	'Active computers are those expected to be actively updating their status in the DB with the current time.
	'Computers that miss notifying for more than this time are considered delinquent.
	Public Const ACTIVE_COMPUTER_TIMEOUT_MINUTES As Integer = 5
	
	'E-mail constants
	Public Const DEFAULT_OUTGOING_SMTP_PORT As Long = 25
    Public Const DEFAULT_OUTGOING_SMTP_PORT_GMAIL As Long = 587
	''' <summary>
	''' Clear sets the from-address to this default; a reloaded record instead takes whatever
	''' from-address its row holds.
	''' </summary>
	Public Const DEFAULT_OUTGOING_FROMADDRESS As String = "noreply@notify.example"
	Public Const DEFAULT_OUTGOING_TOADDRESS As String = "recipient@mail.example"
	''' <summary>
	''' SendNotificiation multiplies this by 1000 and converts with CInt, so SmtpClient.Timeout
	''' becomes 60000 milliseconds.
	''' </summary>
	Public Const TIMEOUT_SENDMAIL_SECONDS As Long = 60
	''' <summary>
	''' Prepended to the subject only after the body has been built, so the first line of the body
	''' shows the subject without this prefix.
	''' </summary>
	Public Const MAIL_PREFIX As String = "[INFINITY] "
	
	'Delay in seconds before checking other computers for performing an individual computer status update
	Public Const UPDATESTATUS_DELAY_IN_SECONDS As Integer = 5
	
	'% of CPU usage that is thought to be too busy to help with overall load of the database
	' Basically Infinity consider this type of computer as an office computer that ought maximize the resources for the user
	Public Const CPU_BUSY_THRESHOLD As Double = 95
	
	'Enumerations
    Public Enum ComputerTypeEnum
        ''' <summary>
        ''' Unset is what Clear stores; whenever UpdateStatus sees a state change it overwrites the
        ''' type with MyComputerType().
        ''' </summary>
        Unset = 0
        AgentAndInterface = 1
        AgentOnly = 2
        InterfaceOnly = 3
        Evaluation = 4
        Evaluation_AgentOnly = 5
        ''' <summary>
        ''' Counts the real values and matches the six entries of ComputerTypeEnumString; a new type
        ''' must go before this sentinel and get a label at the same index, or
        ''' ComboColumnForComputerType will index past the array.
        ''' </summary>
        NumberOfTypes = 6
    End Enum
    ''' <summary>
    ''' Every value below NumberOfStates falls into exactly one of IsActive (Waiting, Processing),
    ''' IsPaused (Paused, PausedUntilIdle, PausedForMaintenance), IsHibernating (the five
    ''' Hibernating values) or IsOffline (Offline, PendingStartup, StartupFailed,
    ''' ShutdownRequested); a new state needs a place in one of those checks.
    ''' </summary>
    Public Enum ComputerStateEnum
        Offline = 0 'Used to store offline state but not used otherwise - instead 'delinquent' is used by querying for computers since time is checked in server (not database server)
        PendingStartup = 1
        StartupFailed = 2                               'Computer tried to startup but failed for some reason (conflicting DB version presence)
        Connected_Waiting = 3
        Connected_Processing = 4
        Connected_Paused = 5
        Connected_PausedUntilIdle = 6
        ShutdownRequested = 7                           'Shutting down - the client is signalling that it will be offline continually for a while - until a computer requests an update of running status
        Hibernating_ConnectionError = 8                 'Server can't connect - hibernation allows more frequent client checks to attempt reactons when DB comes back online
        Hibernating_DatabaseFull = 9                    'Unique enumerations for why we hibernate because those can be fixed on the 'client' end as well
        Hibernating_Memory = 10
        Hibernating_DatabaseFail = 11                   'Client has erorred malfunctioned the database
        Hibernating_ComputerLimit = 12                  'Client has exceeded the license computer limit
        Connected_PausedForMaintenance = 13
        ''' <summary>
        ''' Counts the fourteen stored states and equals the length of ComputerStateEnumString;
        ''' ComboColumnForComputerState stops just below it.
        ''' </summary>
        NumberOfStates = 14

        ''' <summary>
        ''' Sits above the sentinel, so it has no display string, is never offered by
        ''' ComboColumnForComputerState, and none of the Is... properties recognise it as a state.
        ''' </summary>
        AnyActiveState = 15
    End Enum
    ''' <summary>
    ''' UpdateStatus chooses Unset when there is no main form, Minimized before checking idleness,
    ''' then VisibleIdle or VisibleActive; QueryStringForOnlineComputers can filter on
    ''' VisibleActive.
    ''' </summary>
    Public Enum DisplayStateEnum
        Unset = 0
        VisibleActive = 1
        VisibleIdle = 2
        Minimized = 3
        NumberOfStates = 4
    End Enum
    ''' <summary>
    ''' Held as a pending request; UpdateStatus sets it back to None once the actual state satisfies
    ''' it, and a value of None is left as it is.
    ''' </summary>
    Public Enum RequestedStateEnum
        None = 0
        Offline = 1
        Processing = 2
        Paused = 3
        StartMaintenance = 4
        EndMaintenance = 5
        NumberOfStates = 6
    End Enum
    ''' <summary>
    ''' UpdateStatus maps an unactivated accelerator to NotLicensed, activated but unavailable to
    ''' NotEnabled, and activated and available to Enabled.
    ''' </summary>
    Public Enum AcceleratorStateEnum
        NotLicensed = 0
        NotEnabled = 1
        Enabled = 2
        NumberOfStates = 3
    End Enum
	
    'Strings for these 'enum types
    Public Shared ComputerTypeEnumString() As String = {
     "Unset",
     "Interface/Agent",
     "Agent Only",
     "Interface Only",
     "Trial",
     "Trial Agent"
     }
    ''' <summary>
    ''' Indexed by ComputerStateEnum value, so entry 13 labels Connected_PausedForMaintenance;
    ''' inserting an entry in the middle would shift every later label onto the wrong state.
    ''' </summary>
    Public Shared ComputerStateEnumString() As String = {
     "Offline",
     "Pending Startup",
     "Startup Failed",
     "Waiting for Experiments",
     "Processing Experiments",
     "Paused",
     "Paused Until Idle",
     "Shutdown Requested",
     "Hibernating (Connection)",
     "Hibernating (DB Size)",
     "Hibernating (Memory)",
     "Hibernating (DB Fail)",
     "Hibernating (Trial Limit)",
     "Waiting for Maintenance"
     }
    Public Shared DisplayStateEnumString() As String = {
     "Unset",
     "Active",
     "Idle",
     "Minimized"
     }
    Public Shared RequestedStateEnumString() As String = {
     "None",
     "Offline",
     "Processing",
     "Paused",
     "Start Maintenance",
     "End Maintenance"
     }
    ''' <summary>
    ''' Three labels for accelerator values 0 to 2; ComboColumnForAcceleratorState reads exactly
    ''' these indexes.
    ''' </summary>
    Public Shared AcceleratorStateEnumString() As String = {
     "Not Licensed",
     "Licensed, Not Enabled",
     "Enabled"
     }
	
	'Private member variables
	Protected m_ComputerName As String
	''' <summary>
	''' Rewritten from MyComputerType on each state change in UpdateStatus, not on every heartbeat.
	''' </summary>
	Protected m_Type As ComputerTypeEnum
	''' <summary>
	''' Besides Clear and reload, UpdateStatus and HandleDelinquent are the methods here that change
	''' it; UpdateStatus tests the previous value before assigning the new one.
	''' </summary>
	Protected m_State As ComputerStateEnum 'Current state of the system.
	Protected m_DisplayState As DisplayStateEnum
	Protected m_RequestedState As RequestedStateEnum 'State that the computer wants to get itself into (still awaiting action). Clients request these changes then read them back in on ComputerUpdateStatus (a main loop event)
	''' <summary>
	''' UpdateStatus sets this from database time rather than the local clock, so the timeout
	''' comparisons in the query builders compare times from one clock.
	''' </summary>
	Protected m_LastStatusTime As Date
	''' <summary>
	''' Stored as Double but exposed as Single; UpdateStatus replaces it with a fresh positive
	''' reading or halves it when the reading is zero.
	''' </summary>
	Protected m_LastCPUUsagePercentage As Double
	Protected m_LastActiveThreadFlags As Integer
	''' <summary>
	''' Persisted under the column named by s_NumberOfActiveProcessors, whose text is
	''' NumberOfEnabledProcessors.
	''' </summary>
	Protected m_NumberOfActiveProcessors As Integer
	Protected m_NumberOfAvailableProcessors As Integer
	''' <summary>
	''' Compared against maxProcessors in QueryStringForBetterActiveProcessor to pick computers with
	''' more capacity.
	''' </summary>
	Protected m_MaximumNumberOfAvailableProcessors As Integer
	Protected m_AcceleratorState As AcceleratorStateEnum
	Protected m_Notification_DefaultEmail As String
	Protected m_Notification_FromEmail As String
	Protected m_Notification_SMTPHostName As String
	''' <summary>
	''' Zero means SendNotificiation leaves SmtpClient's own default port in place.
	''' </summary>
	Protected m_Notification_SMTPPort As Integer
	Protected m_Notification_SMTPRequiresAuth As Boolean
	Protected m_Notification_SMTPLoginName As String
	''' <summary>
	''' Held decrypted in memory; the stored column carries the modNDEncryption.Encrypt result, so
	''' every reload and write passes through Decrypt or Encrypt.
	''' </summary>
	Protected m_Notification_SMTPPassword As String
	
	'Computer-specific database columns
	Public Const s_ComputerName As String = "ComputerName" 'e.g. Small Cluster
	Public Const s_Type As String = "Type"
	Public Const s_State As String = "State"
	Public Const s_DisplayState As String = "DisplayState" 'Computer's display state (e.g. idle/active) has no effect on its ability to process
	Public Const s_RequestedState As String = "RequestedState"
	Public Const s_LastStatusTime As String = "LastStatusTime"
	Public Const s_LastCPUUsagePercentage As String = "LastCPUUsagePercentage"
	Public Const s_LastActiveThreadFlags As String = "LastActiveThreadFlags"
	''' <summary>
	''' This column text is repeated literally in QueryStringForOverallActiveProcessorCount, so
	''' renaming the column means changing both places.
	''' </summary>
	Public Const s_NumberOfActiveProcessors As String = "NumberOfEnabledProcessors"
	Public Const s_NumberOfAvailableProcessors As String = "NumberOfAvailableProcessors"
	Public Const s_MaximumNumberOfAvailableProcessors As String = "MaximumNumberOfAvailableProcessors"
	Public Const s_AcceleratorState As String = "AcceleratorState"
	Public Const s_Notification_DefaultEmail As String = "Notification_DefaultEmail"
	Public Const s_Notification_FromEmail As String = "Notification_FromEmail"
	Public Const s_Notification_SMTPHostName As String = "Notification_SMTPHostName"
	Public Const s_Notification_SMTPPort As String = "Notification_SMTPPort"
	Public Const s_Notification_SMTPRequiresAuth As String = "Notification_SMTPRequiresAuth"
	Public Const s_Notification_SMTPLoginName As String = "Notification_SMTPLoginNam"
	''' <summary>
	''' The column is verified as a 255-character string, and the encrypted form is what has to fit
	''' in it.
	''' </summary>
	Public Const s_Notification_SMTPPassword As String = "Notification_SMTPPassword"
	
    ''' <summary>
    ''' Creates an empty object without reading or writing storage.
    ''' </summary>
    Public Sub New()
        MyBase.New(False)
    End Sub
	
    ''' <summary>
    ''' Loads the fields from the wrapper's current row through Storage_Reload instead of assigning
    ''' them here.
    ''' </summary>
    Public Sub New(ByVal dataWrapper As clsDPDataSetWrapper)
        MyBase.New(False)
        Storage_Reload(dataWrapper, "")
    End Sub
	
	''' <summary>
	''' Sets name, type, starting state and a status time from the local clock (UpdateStatus later
	''' uses database time), then calls Storage_Add so the row is created straight away.
	''' </summary>
	Public Sub New(ByVal newName As String, ByVal newType As ComputerTypeEnum, Optional ByVal initialState As ComputerStateEnum = ComputerStateEnum.Offline, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        MyBase.New(False)
        m_ComputerName = newName
        m_Type = newType
        m_State = initialState
        m_DisplayState = DisplayStateEnum.Unset
        m_LastStatusTime = Now
        Storage_Add(connection)
	End Sub
	
    ''' <summary>
    ''' The result of Clear_Object becomes the return value, and the resets after it don't affect
    ''' that result. After Clear the host name is empty, so NotificationSettingsValid is False even
    ''' though port and from-address have defaults.
    ''' </summary>
    Public Overrides Function Clear() As Boolean
        Clear = Clear_Object()
        m_ComputerName = ""
        m_Type = ComputerTypeEnum.Unset
        m_State = ComputerStateEnum.Offline
        m_DisplayState = DisplayStateEnum.Unset
        m_RequestedState = RequestedStateEnum.None
        ' Date.FromOADate(0) is the same instant as the default the LastStatusTime column gets in
        ' Storage_VerifyTable_ClassSpecific.
        m_LastStatusTime = Date.FromOADate(0)
        m_LastCPUUsagePercentage = 0
        m_LastActiveThreadFlags = 0
        m_NumberOfActiveProcessors = 0
        m_NumberOfAvailableProcessors = 0
        m_MaximumNumberOfAvailableProcessors = 0
        m_AcceleratorState = CType(0, AcceleratorStateEnum)
        m_Notification_DefaultEmail = ""
        m_Notification_FromEmail = DEFAULT_OUTGOING_FROMADDRESS
        m_Notification_SMTPHostName = ""
        ' The Long constant 25 is in Integer range, so this constant narrowing is accepted under
        ' Option Strict.
        m_Notification_SMTPPort = DEFAULT_OUTGOING_SMTP_PORT
        m_Notification_SMTPRequiresAuth = False
        m_Notification_SMTPLoginName = ""
        m_Notification_SMTPPassword = ""
    End Function
	
	Public Overrides ReadOnly Property Object_ClassID() As clsDPObject.ObjectClassIDEnum
		Get
			Object_ClassID = clsDPObject.ObjectClassIDEnum.Client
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
	''' <summary>
	''' Only includeTypeForEmail changes the result, by prefixing "Client: " to the name; the other
	''' two options are ignored here.
	''' </summary>
	Public Overrides ReadOnly Property Object_MessageSourceText(Optional ByVal useShortName As Boolean = False, Optional ByVal includeTypeForEmail As Boolean = False, Optional ByVal includeParents As Boolean = False) As String
		Get
			Object_MessageSourceText = m_ComputerName
			If includeTypeForEmail Then Object_MessageSourceText = "Client: " & Object_MessageSourceText
		End Get
	End Property
	Public Overrides ReadOnly Property ReportString() As String
		Get
			' An ID of 7 with the name Lab gives "Client ID#7 - Lab"; with an empty name the
			' result is only "Client ID#7".
			ReportString = "Client ID#" & m_ID
			If m_ComputerName <> "" Then ReportString = ReportString & " - " & m_ComputerName
		End Get
	End Property
	
	Public ReadOnly Property AcceleratorState() As AcceleratorStateEnum
		Get
			AcceleratorState = m_AcceleratorState
		End Get
	End Property
	Public ReadOnly Property ComputerName() As String
		Get
			ComputerName = m_ComputerName
		End Get
	End Property
	Public ReadOnly Property ComputerType() As ComputerTypeEnum
		Get
			ComputerType = m_Type
		End Get
	End Property
	Public ReadOnly Property DisplayState() As DisplayStateEnum
		Get
			DisplayState = m_DisplayState
		End Get
	End Property
	Public ReadOnly Property IsActive() As Boolean
		Get
			' Waiting counts as active as well as Processing, the same state pair the
			' active-computer queries select on.
			IsActive = (m_State = ComputerStateEnum.Connected_Processing) Or (m_State = ComputerStateEnum.Connected_Waiting)
		End Get
	End Property
	Public ReadOnly Property IsHibernating() As Boolean
		Get
			IsHibernating = (m_State = ComputerStateEnum.Hibernating_ConnectionError) Or (m_State = ComputerStateEnum.Hibernating_DatabaseFull) Or (m_State = ComputerStateEnum.Hibernating_DatabaseFail) Or (m_State = ComputerStateEnum.Hibernating_Memory) Or (m_State = ComputerStateEnum.Hibernating_ComputerLimit)
		End Get
	End Property
	Public ReadOnly Property IsOffline() As Boolean
		Get
			' PendingStartup and ShutdownRequested count as offline here, yet
			' QueryStringForOnlineComputers still returns them because it excludes only Offline
			' and StartupFailed.
			IsOffline = (m_State = ComputerStateEnum.Offline) Or (m_State = ComputerStateEnum.StartupFailed) Or (m_State = ComputerStateEnum.PendingStartup) Or (m_State = ComputerStateEnum.ShutdownRequested)
		End Get
	End Property
	Public ReadOnly Property IsPaused() As Boolean
		Get
			' Includes Connected_PausedForMaintenance, which is why UpdateStatus clears a
			' StartMaintenance request once maintenance has begun.
			IsPaused = (m_State = ComputerStateEnum.Connected_Paused) Or (m_State = ComputerStateEnum.Connected_PausedUntilIdle) Or (m_State = ComputerStateEnum.Connected_PausedForMaintenance)
		End Get
	End Property
	Public ReadOnly Property LastActiveThreadFlags() As Integer
		Get
			LastActiveThreadFlags = m_LastActiveThreadFlags
		End Get
	End Property
	Public ReadOnly Property LastCPUUsagePercentage() As Single
		Get
			' Narrowed from the stored Double with CSng, so callers see single precision.
			LastCPUUsagePercentage = CSng(m_LastCPUUsagePercentage)
		End Get
	End Property
	Public ReadOnly Property LastStatusTime() As Date
		Get
			LastStatusTime = m_LastStatusTime
		End Get
	End Property
	Public ReadOnly Property MaximumNumberOfAvailableProcessors() As Integer
		Get
			MaximumNumberOfAvailableProcessors = m_MaximumNumberOfAvailableProcessors
		End Get
	End Property
    Public ReadOnly Property NotificationSettingsValid() As Boolean
        Get
            ' True only when a host name is set and, if authentication is required, both login and
            ' password are non-empty; a set host with authentication on and an empty password
            ' gives False.
            NotificationSettingsValid = Not ((m_Notification_SMTPHostName = "") Or ((m_Notification_SMTPRequiresAuth) AndAlso ((m_Notification_SMTPLoginName = "") Or (m_Notification_SMTPPassword = ""))))
        End Get
    End Property
	Public ReadOnly Property Notification_DefaultEmail() As String
		Get
			Notification_DefaultEmail = m_Notification_DefaultEmail
		End Get
	End Property
	Public ReadOnly Property Notification_FromEmail() As String
		Get
			Notification_FromEmail = m_Notification_FromEmail
		End Get
	End Property
	Public ReadOnly Property Notification_SMTPHostName() As String
		Get
			Notification_SMTPHostName = m_Notification_SMTPHostName
		End Get
	End Property
	Public ReadOnly Property Notification_SMTPLoginName() As String
		Get
			Notification_SMTPLoginName = m_Notification_SMTPLoginName
		End Get
	End Property
	Public ReadOnly Property Notification_SMTPPassword() As String
		Get
			Notification_SMTPPassword = m_Notification_SMTPPassword
		End Get
	End Property
	Public ReadOnly Property Notification_SMTPPort() As Integer
		Get
			Notification_SMTPPort = m_Notification_SMTPPort
		End Get
	End Property
	Public ReadOnly Property Notification_SMTPRequiresAuth() As Boolean
		Get
			Notification_SMTPRequiresAuth = m_Notification_SMTPRequiresAuth
		End Get
	End Property
	Public ReadOnly Property NumberOfActiveProcessors() As Integer
		Get
			NumberOfActiveProcessors = m_NumberOfActiveProcessors
		End Get
	End Property
	Public ReadOnly Property RequestedState() As RequestedStateEnum
		Get
			RequestedState = m_RequestedState
		End Get
	End Property
	''' <summary>
	''' If the value already matches, HandleChange is skipped and the result stays True, but the
	''' lock is still taken and released.
	''' </summary>
	Public Function SetRequestedState(ByVal newRequestedState As RequestedStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		
		' A failed lock returns False without touching the field.
		If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
			Try
				If m_RequestedState <> newRequestedState Then
					m_RequestedState = newRequestedState
					success = HandleChange(connection)
				End If
			Catch ex As Exception
				success = False
			Finally
				' Runs on every path after a successful lock, including when HandleChange throws.
				Storage_ReleaseRecordLock(connection)
			End Try
		Else
			success = False
		End If
		
		SetRequestedState = success
	End Function
	Public ReadOnly Property State() As ComputerStateEnum
		Get
			State = m_State
		End Get
	End Property
	
	''' <summary>
	''' Counterpart to QueryStringForDelinquent: setting Offline removes the row from that query's
	''' results, while LastStatusTime is left untouched and CPU and thread flags drop to zero.
	''' </summary>
	Public Function HandleDelinquent(Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		
		If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
			Try
				'Mark offline and lock down as offline until it comes back online and registers itself
				m_State = ComputerStateEnum.Offline
				m_LastCPUUsagePercentage = 0
				m_LastActiveThreadFlags = 0
				If Not HandleChange(connection) Then success = False
			Catch ex As Exception
				success = False
			Finally
				Storage_ReleaseRecordLock(connection)
			End Try
		Else
			success = False
		End If
		
		HandleDelinquent = success
	End Function
	
	''' <summary>
	''' Recipients come only from toAddress. True means the send was started; delivery finishes
	''' later, and its outcome does not reach this return value.
	''' </summary>
	Public Function SendNotificiation(ByVal subject As String, ByVal message As String, ByVal toAddress As String, Optional ByVal errorMessage As String = "") As Boolean
		'Sends a notification to all registered clients via e-mail notification
		
		Dim mailClient As SmtpClient = Nothing
		Dim mailMsg As Net.Mail.MailMessage = Nothing
		Dim success As Boolean = True
		Dim rcpt As String
		
		errorMessage = ""
		' With invalid settings no message or client is built and the fixed error text is reported
		' instead.
		If NotificationSettingsValid Then
			Try
				'Create the e-mail message
				mailMsg = New Net.Mail.MailMessage
				mailMsg.Subject = subject
				' Body layout: the unprefixed subject, a Time line taken from database time rather
				' than the local clock, a blank line, then the message.
				mailMsg.Body = subject & vbNewLine & "Time: " & CStr(g_DBAccess.GetDatabaseTime(Nothing, False)) & vbNewLine & vbNewLine & message
				
				'Try to send to each client who wants it
				'Create the client for the configured mail server
				mailClient = New SmtpClient
				mailClient.Host = m_Notification_SMTPHostName
				' 60 seconds times 1000 gives the 60000 milliseconds SmtpClient.Timeout expects.
				mailClient.Timeout = CInt(TIMEOUT_SENDMAIL_SECONDS * 1000)
				' A stored port of zero keeps SmtpClient's default port.
				If m_Notification_SMTPPort <> 0 Then mailClient.Port = m_Notification_SMTPPort
				' When authentication is on, credentials and SSL are switched on together; no path
				' here sets credentials without enabling SSL.
				If m_Notification_SMTPRequiresAuth Then
					If (m_Notification_SMTPLoginName <> "") And (m_Notification_SMTPPassword <> "") Then
						mailClient.DeliveryMethod = SmtpDeliveryMethod.Network
                        mailClient.Credentials = New System.Net.NetworkCredential(m_Notification_SMTPLoginName, m_Notification_SMTPPassword)
                        mailClient.EnableSsl = True
                    Else
						success = False
						errorMessage = "Login or password unset."
					End If
				End If

				' MailAddress parses the stored from-address here, so a malformed value throws and
				' lands in the outer Catch, which disposes whatever was created.
				mailMsg.From = New MailAddress(m_Notification_FromEmail)
				'toAddress can be multiple e-mails separated by ;'s - add all in the To list of the message
                For Each rcpt In toAddress.Split(";"c)
                    ' Two addresses joined by one semicolon give two recipients; an empty segment,
                    ' as left by a trailing semicolon, makes MailAddress throw and the outer Catch
                    ' ends the send.
                    mailMsg.To.Add(New MailAddress(rcpt))
                Next

				' The prefix is added after the body was composed, so only the subject line
				' carries it.
				mailMsg.Subject = MAIL_PREFIX & mailMsg.Subject
				Try
					' The handler is attached to this client instance alone, and that instance is
					' disposed in the handler, so handlers do not pile up across calls.
					AddHandler mailClient.SendCompleted, AddressOf MailClient_SendCompleted
					' The message is passed as the user token so MailClient_SendCompleted can
					' recover it from UserState and dispose it.
					mailClient.SendAsync(mailMsg, mailMsg)
				Catch ex As Exception
					' Because the send never started, both objects are disposed here rather than
					' in the completion handler.
					mailMsg.Dispose()
					mailClient.Dispose()
					success = False
					' The inner and outer tags in the generated text show which Try caught the
					' exception.
					errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "inner", "")
				End Try
			Catch ex As Exception
				If mailMsg IsNot Nothing Then mailMsg.Dispose()
				If mailClient IsNot Nothing Then mailClient.Dispose()
				success = False
				errorMessage = clsDPMessage.GenerateExceptionMessageText(ex, System.Reflection.MethodBase.GetCurrentMethod(), "outer", "")
			End Try
		Else
			success = False
			errorMessage = "E-mail settings not valid."
		End If

		' Called on every path with the final success flag and error text.
		GenerateFailMessage(success, System.Reflection.MethodBase.GetCurrentMethod(), errorMessage, "")
		SendNotificiation = success
	End Function

	''' <summary>
	''' Runs when the asynchronous send ends; the casts rely on SendNotificiation passing the
	''' MailMessage as the token and the event being raised by the SmtpClient.
	''' </summary>
	Private Sub MailClient_SendCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
		DirectCast(e.UserState, MailMessage).Dispose()
		DirectCast(sender, SmtpClient).Dispose()
	End Sub
	
	''' <summary>
	''' Writes all seven settings at once without validation, so an empty host stored here makes
	''' NotificationSettingsValid False and SendNotificiation refuse to send.
	''' </summary>
	Public Function UpdateNotificationSettings(ByVal defaultEmail As String, ByVal fromEmail As String, ByVal smtpHostName As String, ByVal smtpPort As Integer, ByVal smtpRequiresAuth As Boolean, ByVal smtpLoginName As String, ByVal smtpPassword As String, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		
		' Fields are assigned only after the lock call succeeds, so a failed lock returns False
		' and leaves the object unchanged.
		If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
			Try
				m_Notification_DefaultEmail = defaultEmail
				m_Notification_FromEmail = fromEmail
				m_Notification_SMTPHostName = smtpHostName
				m_Notification_SMTPPort = smtpPort
				m_Notification_SMTPRequiresAuth = smtpRequiresAuth
				m_Notification_SMTPLoginName = smtpLoginName
				m_Notification_SMTPPassword = smtpPassword
				
				If Not HandleChange(connection) Then success = False
			Catch ex As Exception
				success = False
			Finally
				Storage_ReleaseRecordLock(connection)
			End Try
		Else
			success = False
		End If
		
		UpdateNotificationSettings = success
	End Function
	''' <summary>
	''' Heartbeat for the local machine. Under the record lock it stamps time, display state, CPU,
	''' thread flags, processor counts and accelerator state, applies currentState, and clears
	''' satisfied requests. It then saves with HandleChange and, only when the state changed, runs
	''' Database_HandleComputerStateChange afterwards.
	''' </summary>
	Public Function UpdateStatus(ByVal currentState As ComputerStateEnum, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
		Dim success As Boolean = True
		
		' Calling this on another computer's object returns False without taking any lock.
		If MyComputerID() <> m_ID Then
			success = False
		Else
			If Storage_RequestRecordLockAndRefresh(connection, True, True) Then
				Try
					Dim updateStateHasChanged As Boolean
                    ' Stays at the OA zero date unless the PendingStartup branch below fills it,
                    ' and is passed to Database_HandleComputerStateChange either way.
                    Dim pendingStartupLastComputerActiveTime As Date = Date.FromOADate(0)
					
					updateStateHasChanged = False
					
					'Get the current network time (not necessarily the time on the computer) as the status time
					m_LastStatusTime = g_DBAccess.GetDatabaseTime(connection, False)
					
					'Handle the visibility state
					If g_MainForm Is Nothing Then
						m_DisplayState = DisplayStateEnum.Unset
					ElseIf g_MainForm.WindowState = FormWindowState.Minimized Then 
						' Minimization is tested before idleness, so a minimized window reports
						' Minimized even when the machine is idle.
						m_DisplayState = DisplayStateEnum.Minimized
                    ElseIf IsComputerIdle(-1) Then
                        m_DisplayState = DisplayStateEnum.VisibleIdle
                    Else
                        m_DisplayState = DisplayStateEnum.VisibleActive
					End If
					
					'reset the status flags if we are now intentionally offline - idle / pending statuses maintain state
					If m_State = ComputerStateEnum.Offline Then
						' This tests the state stored before currentState is applied below, so a
						' computer leaving Offline still reports zero CPU and thread flags on this
						' pass.
						m_LastCPUUsagePercentage = 0
						m_LastActiveThreadFlags = 0
					Else
						'Update the most recent CPU usage of infinity
						' Records the highest recent usage (the main engine updates the CPU usage)
                        Dim lastestCPUPercentage As Single = Performance_CPUUsagePercent()

                        ' Example: a stored 40 followed by readings 0, 0 and 30 becomes 20, then
                        ' 10, then 30; a negative reading leaves the stored value unchanged.
                        If (lastestCPUPercentage > 0) Then 'CheckIf greater than 0 meaning that it has finished checking percentage
                            m_LastCPUUsagePercentage = lastestCPUPercentage 'Update value
                        ElseIf (lastestCPUPercentage = 0) Then '0 value means infinity has not used CPU since last check.
                            m_LastCPUUsagePercentage = m_LastCPUUsagePercentage / 2
                        End If

                        'Update the thread flags
                        m_LastActiveThreadFlags = clsDPThreadController.ActiveThreadFlags()
					End If
			
                    ' Equal states skip the type refresh and the later
                    ' Database_HandleComputerStateChange call.
                    If currentState <> m_State Then
                        ' The last processing status time is fetched only when entering
                        ' PendingStartup while no computer is actively processing; otherwise the
                        ' zero date is passed on.
                        If (currentState = ComputerStateEnum.PendingStartup) AndAlso Not Database_HaveActiveProcessingComputers(connection) Then
                            pendingStartupLastComputerActiveTime = Database_LastProcessingComputerStatusTime(connection)
                        End If

                        'State has changed - store the new state and the new computer type - if infinity was compiled for single-threaded operation it will appear as an EvaluationComputer - otherwise it will appear as an AgentAndInterface computer
                        m_State = currentState
                        ' Type changes only together with state, so a type change alone is not
                        ' picked up until the next state change.
                        m_Type = MyComputerType()
                        updateStateHasChanged = True
                    End If
					
                    ' Processor counts are refreshed on every call, whatever the state.
                    m_NumberOfActiveProcessors = Engine_NumberOfProcessors_ForNormalProcessing(False, False)
                    m_NumberOfAvailableProcessors = Engine_NumberOfProcessors_Available()
                    m_MaximumNumberOfAvailableProcessors = Engine_NumberOfProcessors_Maximum()

                    If Engine_IsAcceleratorActivated() Then
                        If Engine_IsAcceleratorAvailable() Then
                            m_AcceleratorState = AcceleratorStateEnum.Enabled
                        Else
                            m_AcceleratorState = AcceleratorStateEnum.NotEnabled
                        End If
                    Else
                        m_AcceleratorState = AcceleratorStateEnum.NotLicensed
                    End If
					
					'Reset the requested state to none when we get in that state (we don't automatically get into that state)
					Select Case m_RequestedState
						' Offline is satisfied only by the exact Offline state, not by the other
						' states that IsOffline groups with it.
						Case RequestedStateEnum.Offline
							If m_State = ComputerStateEnum.Offline Then m_RequestedState = RequestedStateEnum.None
							
						Case RequestedStateEnum.Paused
							' Paused is satisfied once the computer is paused, hibernating, or in
							' any state IsOffline accepts.
							If IsPaused Or IsHibernating Or IsOffline Then m_RequestedState = RequestedStateEnum.None
							
						Case RequestedStateEnum.Processing
							' Processing is satisfied by Waiting as well as Processing, because
							' IsActive accepts both.
							If IsActive Then m_RequestedState = RequestedStateEnum.None
							
						Case RequestedStateEnum.StartMaintenance
							If IsPaused Or IsHibernating Or IsOffline Then m_RequestedState = RequestedStateEnum.None
							
						Case RequestedStateEnum.EndMaintenance
							' EndMaintenance clears as soon as the state is anything other than
							' PausedForMaintenance, including when maintenance never started.
							If m_State <> ComputerStateEnum.Connected_PausedForMaintenance Then m_RequestedState = RequestedStateEnum.None
					End Select
					
					' A save failure is recorded in success, but the state-change handling below
					' still runs.
					If Not HandleChange(connection) Then success = False
					
					'I realize with multiple callbacks that the flag approach is kind of messy - but I like it better than trying to make more callbacks - at this point there are way too many callbacks for less immediate updates as-is. In the interest of time, it'll stay this way for now.
                    If updateStateHasChanged Then
                        ' Runs after HandleChange and only when currentState differed from the
                        ' stored state, receiving the pending-startup time captured above.
                        If Not Database_HandleComputerStateChange(pendingStartupLastComputerActiveTime, connection) Then success = False
                    End If
                Catch ex As Exception
                    success = False
                Finally
                    ' Releases the lock on every path after it was obtained, including exceptions
                    ' from HandleChange or the state-change handling.
                    Storage_ReleaseRecordLock(connection)
                End Try
            Else
                success = False
            End If
		End If
		
		UpdateStatus = success
	End Function
	
	''' <summary>
	''' Declares that Computers rows take the explicit record locking that the mutating methods here
	''' request.
	''' </summary>
	Protected Overrides Function Storage_ClassSupportsRecordLocking() As Boolean
		Storage_ClassSupportsRecordLocking = True 'This class supports explicit record locking
	End Function
	
	''' <summary>
	''' Reads every column named by the s_ constants. Enum columns go through CInt and CType, which
	''' accept any integer, so a stored value outside the declared members is kept as is. The result
	''' is True and errorMessage is left unset.
	''' </summary>
	Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
		Dim success As Boolean = True
		
		m_ComputerName = CStr(dataWrapper(s_ComputerName, False))
		m_Type = CType(CInt(dataWrapper(s_Type, False)), ComputerTypeEnum)
		m_State = CType(CInt(dataWrapper(s_State, False)), ComputerStateEnum)
		m_DisplayState = CType(CInt(dataWrapper(s_DisplayState, False)), DisplayStateEnum)
		m_RequestedState = CType(CInt(dataWrapper(s_RequestedState, False)), RequestedStateEnum)
		m_LastStatusTime = CDate(dataWrapper(s_LastStatusTime, False))
		m_LastCPUUsagePercentage = CDbl(dataWrapper(s_LastCPUUsagePercentage, False))
		m_LastActiveThreadFlags = CInt(dataWrapper(s_LastActiveThreadFlags, False))
		m_NumberOfActiveProcessors = CInt(dataWrapper(s_NumberOfActiveProcessors, False))
		m_NumberOfAvailableProcessors = CInt(dataWrapper(s_NumberOfAvailableProcessors, False))
		m_MaximumNumberOfAvailableProcessors = CInt(dataWrapper(s_MaximumNumberOfAvailableProcessors, False))
		m_AcceleratorState = CType(CInt(dataWrapper(s_AcceleratorState, False)), AcceleratorStateEnum)
		m_Notification_DefaultEmail = CStr(dataWrapper(s_Notification_DefaultEmail, False))
		m_Notification_FromEmail = CStr(dataWrapper(s_Notification_FromEmail, False))
		m_Notification_SMTPHostName = CStr(dataWrapper(s_Notification_SMTPHostName, False))
		m_Notification_SMTPPort = CInt(dataWrapper(s_Notification_SMTPPort, False))
		m_Notification_SMTPRequiresAuth = CBool(dataWrapper(s_Notification_SMTPRequiresAuth, False))
		m_Notification_SMTPLoginName = CStr(dataWrapper(s_Notification_SMTPLoginName, False))
		' Decrypted with the same key argument Storage_Write_ClassSpecific uses to encrypt; the
		' two must stay in step or the loaded password will differ from the saved one.
		m_Notification_SMTPPassword = modNDEncryption.Decrypt(CStr(dataWrapper(s_Notification_SMTPPassword, False)), "PASSWORD")
		
		Storage_Reload_ClassSpecific = success
	End Function
	
	Public Overrides ReadOnly Property Storage_TableName() As String
		Get
			Storage_TableName = Storage_TableNameConst
		End Get
	End Property
	
	Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
		Dim success As Boolean = True

		' All eight calls share one success flag; the column sets line up with the filters in the
		' query builders below, such as State with LastStatusTime for the active and delinquent
		' queries.
		Database_VerifyIndexWithCheck(success, 1, Storage_TableName, connection, errorMessage, s_ComputerName, s_Type, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 2, Storage_TableName, connection, errorMessage, s_Notification_SMTPHostName, s_ComputerName, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 3, Storage_TableName, connection, errorMessage, s_Type, s_State, s_LastStatusTime, "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 4, Storage_TableName, connection, errorMessage, s_State, s_LastStatusTime, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 5, Storage_TableName, connection, errorMessage, s_State, s_MaximumNumberOfAvailableProcessors, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 6, Storage_TableName, connection, errorMessage, s_State, s_AcceleratorState, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 7, Storage_TableName, connection, errorMessage, s_State, s_DisplayState, "", "", "", "", "", "", "", "")
		Database_VerifyIndexWithCheck(success, 8, Storage_TableName, connection, errorMessage, s_State, s_ID, "", "", "", "", "", "", "", "") 'Special case - this is the only way right now to get the entire table ordered by ID

		Storage_VerifyIndices_ClassSpecific = success
	End Function
	
	Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
		' String columns are declared at 255 characters, matching the lengths passed to
		' SetStringValue in Storage_Write_ClassSpecific.
		Storage_VerifyColumn_String(success, connection, s_ComputerName, 255, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_Integer(success, connection, s_Type, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_State, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_DisplayState, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_RequestedState, errorMessage, tableChanged, 0, False)
		' This default literal is the OLE Automation zero date, the same value Clear assigns with
		' Date.FromOADate(0).
		Storage_VerifyColumn_Date(success, connection, s_LastStatusTime, errorMessage, tableChanged, #12/30/1899#)
		Storage_VerifyColumn_Double(success, connection, s_LastCPUUsagePercentage, errorMessage, tableChanged, 0.0)
		Storage_VerifyColumn_Integer(success, connection, s_LastActiveThreadFlags, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_NumberOfActiveProcessors, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_NumberOfAvailableProcessors, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_MaximumNumberOfAvailableProcessors, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Integer(success, connection, s_AcceleratorState, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_String(success, connection, s_Notification_DefaultEmail, 255, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_String(success, connection, s_Notification_FromEmail, 255, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_String(success, connection, s_Notification_SMTPHostName, 255, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_Integer(success, connection, s_Notification_SMTPPort, errorMessage, tableChanged, 0, False)
		Storage_VerifyColumn_Boolean(success, connection, s_Notification_SMTPRequiresAuth, errorMessage, tableChanged, False)
		Storage_VerifyColumn_String(success, connection, s_Notification_SMTPLoginName, 255, errorMessage, tableChanged, "", False)
		Storage_VerifyColumn_String(success, connection, s_Notification_SMTPPassword, 255, errorMessage, tableChanged, "", False)
	End Sub
	
	Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
		Dim success As Boolean = True
		
		' Writes the same columns Storage_Reload_ClassSpecific reads; name and password go through
		' SetStringValue with a 255 limit, while enums and numbers are assigned directly.
		dataWrapper.SetStringValue(s_ComputerName, m_ComputerName, 255)
		dataWrapper(s_Type, False) = (m_Type)
		dataWrapper(s_State, False) = (m_State)
		dataWrapper(s_DisplayState, False) = (m_DisplayState)
		dataWrapper(s_RequestedState, False) = (m_RequestedState)
		dataWrapper(s_LastStatusTime, False) = (m_LastStatusTime)
		dataWrapper(s_LastCPUUsagePercentage, False) = (m_LastCPUUsagePercentage)
		dataWrapper(s_LastActiveThreadFlags, False) = (m_LastActiveThreadFlags)
		dataWrapper(s_NumberOfActiveProcessors, False) = (m_NumberOfActiveProcessors)
		dataWrapper(s_NumberOfAvailableProcessors, False) = (m_NumberOfAvailableProcessors)
		dataWrapper(s_MaximumNumberOfAvailableProcessors, False) = (m_MaximumNumberOfAvailableProcessors)
		dataWrapper(s_AcceleratorState, False) = (m_AcceleratorState)
		dataWrapper(s_Notification_DefaultEmail, False) = (m_Notification_DefaultEmail)
        dataWrapper(s_Notification_FromEmail, False) = m_Notification_FromEmail
		dataWrapper(s_Notification_SMTPHostName, False) = (m_Notification_SMTPHostName)
		dataWrapper(s_Notification_SMTPPort, False) = (m_Notification_SMTPPort)
		dataWrapper(s_Notification_SMTPRequiresAuth, False) = (m_Notification_SMTPRequiresAuth)
		dataWrapper(s_Notification_SMTPLoginName, False) = (m_Notification_SMTPLoginName)
		' Encrypted on the way out; the 255 limit applies to the encrypted text, not the raw
		' password.
		dataWrapper.SetStringValue(s_Notification_SMTPPassword, modNDEncryption.Encrypt(m_Notification_SMTPPassword, "PASSWORD"), 255)
		
		Storage_Write_ClassSpecific = success
	End Function
	
	'Query generation
	Public Shared Function ComboColumnForAcceleratorState() As clsNDComboColumn
		Dim stateIndex As Integer
		
		' Builds an integer combo column over the accelerator column, labelling values 0 to 2 from
		' AcceleratorStateEnumString.
		ComboColumnForAcceleratorState = New clsNDComboColumn(s_AcceleratorState, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
		With ComboColumnForAcceleratorState
			' The loop stops at NumberOfStates minus one; an enum value added without a matching
			' string would raise IndexOutOfRangeException here.
			For stateIndex = 0 To CInt(AcceleratorStateEnum.NumberOfStates) - 1
				.AddComboValue(stateIndex, AcceleratorStateEnumString(stateIndex))
			Next stateIndex
		End With
	End Function
	Public Shared Function ComboColumnForComputerState() As clsNDComboColumn
		Dim stateIndex As Integer
		
		ComboColumnForComputerState = New clsNDComboColumn(s_State, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
		With ComboColumnForComputerState
			' Stops below NumberOfStates, so AnyActiveState is never offered as a choice.
			For stateIndex = 0 To CInt(ComputerStateEnum.NumberOfStates) - 1
				.AddComboValue(stateIndex, ComputerStateEnumString(stateIndex))
			Next stateIndex
		End With
	End Function
	Public Shared Function ComboColumnForComputerType() As clsNDComboColumn
		Dim stateIndex As Integer
		
		ComboColumnForComputerType = New clsNDComboColumn(s_Type, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
		With ComboColumnForComputerType
			' ComputerTypeEnumString has six entries for the six values 0 to 5 that this loop
			' visits.
			For stateIndex = 0 To CInt(ComputerTypeEnum.NumberOfTypes) - 1
				.AddComboValue(stateIndex, ComputerTypeEnumString(stateIndex))
			Next stateIndex
		End With
	End Function
	
	Public Shared Function QueryStringForAcceleratorAvailable() As String
		' Active means Processing or Waiting with the accelerator Enabled; there is no
		' LastStatusTime check, so a computer past the timeout but not yet marked Offline still
		' matches.
		QueryStringForAcceleratorAvailable = "SELECT * FROM " & Storage_TableNameConst & " WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ComputerStateEnum.Connected_Processing) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ComputerStateEnum.Connected_Waiting) & ")) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_AcceleratorState, False) & " = " & CStr(AcceleratorStateEnum.Enabled) & ")"
	End Function
	
	''' <summary>
	''' With a currentTime of 10:00 the cutoff is 09:55, and only Processing or Waiting rows stamped
	''' after that cutoff match.
	''' </summary>
	Public Shared Function QueryStringForActiveProcessingComputers(ByVal currentTime As Date, Optional ByVal licensedOnly As Boolean = False) As String
        QueryStringForActiveProcessingComputers = "SELECT * FROM " & Storage_TableNameConst
        'Public computers are those computers in 'net mode'
        If licensedOnly Then
            ' licensedOnly keeps only AgentAndInterface and AgentOnly; otherwise every type except
            ' InterfaceOnly matches, including Unset and both Evaluation types.
            QueryStringForActiveProcessingComputers = QueryStringForActiveProcessingComputers & " WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " = " & CStr(ComputerTypeEnum.AgentAndInterface) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " = " & CStr(ComputerTypeEnum.AgentOnly) & "))"
        Else
            QueryStringForActiveProcessingComputers = QueryStringForActiveProcessingComputers & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " <> " & CStr(ComputerTypeEnum.InterfaceOnly) & ")"
        End If

        'Also include only active computers (those that have processed within the timeout window)
        QueryStringForActiveProcessingComputers = QueryStringForActiveProcessingComputers & " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ComputerStateEnum.Connected_Processing) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ComputerStateEnum.Connected_Waiting) & ")) AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastStatusTime, False) & " > " & g_DBAccess.DatabaseValue_Date(currentTime - New TimeSpan(0, ACTIVE_COMPUTER_TIMEOUT_MINUTES, 0), True) & ")"
    End Function
	
	Public Shared Function QueryStringForAllComputers() As String
		QueryStringForAllComputers = "SELECT * FROM " & Storage_TableNameConst
	End Function
	
	''' <summary>
	''' Selects active computers with more maximum processors than maxProcessors; when throttled, a
	''' tie also qualifies if its last CPU usage is below CPU_BUSY_THRESHOLD. With maxProcessors 4,
	''' an 8-processor computer always matches, a 4-processor one only when throttled and under 95.
	''' The FROM clause spells the table name literally.
	''' </summary>
	Public Shared Function QueryStringForBetterActiveProcessor(ByVal maxProcessors As Long, Optional ByVal isThrottled As Boolean = False) As String
		'If isThrottled is false, then the main focus is the number of allocated processors (essentially, server mode)
		'However, if isThrottled is true, both server mode and comp use mode are considered
		'Throttled is basically telling the function to let the normal usage of desktop computers have priority -- This is not the first choice as it will not reduce Infinity usage -- Reduced Infinity usage priority is capped to just the server
		QueryStringForBetterActiveProcessor = "SELECT * FROM Computers WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ComputerStateEnum.Connected_Processing) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ComputerStateEnum.Connected_Waiting) & "))"
		If isThrottled Then
			QueryStringForBetterActiveProcessor = QueryStringForBetterActiveProcessor & " AND ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_MaximumNumberOfAvailableProcessors, False) & " > " & CStr(maxProcessors) & ") OR ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_MaximumNumberOfAvailableProcessors, False) & " = " & CStr(maxProcessors) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastCPUUsagePercentage, False) & " < " & CStr(CPU_BUSY_THRESHOLD) & ")))"
		Else
			QueryStringForBetterActiveProcessor = QueryStringForBetterActiveProcessor & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_MaximumNumberOfAvailableProcessors, False) & " > " & CStr(maxProcessors) & ")"
		End If
	End Function
	
	Public Shared Function QueryStringForComputerName(ByVal computerName As String) As String
        ' Single quotes in the name are doubled before it is placed in the quoted literal, so
        ' Lab'A becomes 'Lab''A'.
        QueryStringForComputerName = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ComputerName, False) & " = '" & Replace(computerName, "'", "''") & "')"
	End Function
	
	''' <summary>
	''' A row stamped exactly at the cutoff matches neither this query nor
	''' QueryStringForActiveProcessingComputers, since one uses &lt; and the other &gt;; excluding
	''' Offline means a computer already reset by HandleDelinquent is not returned again.
	''' </summary>
	Public Shared Function QueryStringForDelinquent(ByVal currentTime As Date) As String
		'Select all computers past the active timeout who are not already delinquent
		QueryStringForDelinquent = "SELECT * FROM " & Storage_TableNameConst & " WHERE ((" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " <> " & CStr(ComputerStateEnum.Offline) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastStatusTime, False) & " < " & g_DBAccess.DatabaseValue_Date(currentTime - New TimeSpan(0, ACTIVE_COMPUTER_TIMEOUT_MINUTES, 0), True) & "))"
	End Function
	
    ''' <summary>
    ''' forMaintenanceOwnership adds TOP 1 and ordering by ID, so the single result is the online
    ''' computer with the lowest ID.
    ''' </summary>
    Public Shared Function QueryStringForOnlineComputers(Optional ByVal activeDisplaysOnly As Boolean = False, Optional ByVal forMaintenanceOwnership As Boolean = False) As String
        'Get computers that are not offline and did not fail their startup. This deliberately includes hibernating computers.
        QueryStringForOnlineComputers = "SELECT" & If(forMaintenanceOwnership, " TOP 1", "") & " * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " <> " & CStr(ComputerStateEnum.Offline) & ") AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " <> " & CStr(ComputerStateEnum.StartupFailed) & ")"
        ' Keeps only VisibleActive displays; Minimized, VisibleIdle and Unset rows are left out.
        If activeDisplaysOnly Then
            QueryStringForOnlineComputers = QueryStringForOnlineComputers & " AND (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_DisplayState, False) & " = " & CStr(DisplayStateEnum.VisibleActive) & ")"
        End If

        If forMaintenanceOwnership Then
            QueryStringForOnlineComputers = QueryStringForOnlineComputers & " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False)
        End If
    End Function
	
	Public Shared Function QueryStringForOverallActiveProcessorCount() As String
		' Sums only Processing computers, not Waiting ones; when no row matches, SQL SUM returns
		' NULL rather than zero.
		QueryStringForOverallActiveProcessorCount = "SELECT SUM(NumberOfEnabledProcessors) FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_State, False) & " = " & CStr(ComputerStateEnum.Connected_Processing) & ")"
	End Function
	
	Public Shared Function QueryStringForHasNotificationSettings() As String
		' An empty host name means no settings, the same test NotificationSettingsValid applies
		' first.
		QueryStringForHasNotificationSettings = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Notification_SMTPHostName, False) & " <> '') ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ComputerName, False)
	End Function
	Public Shared Function QueryStringForID(ByVal clientID As Integer) As String
		' clientID is an Integer turned into text with CStr, so no quoting or escaping is needed.
		QueryStringForID = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " = " & CStr(clientID) & ")"
	End Function
	Public Shared Function QueryStringForLastProcessingStatusTime() As String
		' Returns the newest LastStatusTime among non-InterfaceOnly computers in any state,
		' Offline included.
		QueryStringForLastProcessingStatusTime = "SELECT TOP 1 " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastStatusTime, False) & " FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " <> " & CStr(ComputerTypeEnum.InterfaceOnly) & ") ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_LastStatusTime, False) & " DESC"
	End Function
	Public Shared Function QueryStringForLicensedComputers() As String
		' Licensed here means any of the three non-evaluation, non-Unset types, InterfaceOnly
		' included, unlike the licensedOnly filter in QueryStringForActiveProcessingComputers.
		QueryStringForLicensedComputers = "SELECT * FROM " & Storage_TableNameConst & " WHERE (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " = " & CStr(ComputerTypeEnum.AgentAndInterface) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " = " & CStr(ComputerTypeEnum.AgentOnly) & ") OR (" & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_Type, False) & " = " & CStr(ComputerTypeEnum.InterfaceOnly) & ")"
	End Function
	
End Class
