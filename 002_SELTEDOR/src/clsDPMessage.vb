' Models a status or error message stored in the Messages table, with its text, severity, time
' stamp, computer and email-delivery state. A message built from text and severity takes the local
' computer's ID and the current time, and may be stored at once. EmailedStatus and EmailSendTime
' are updated by callers and written back through SaveEmailStatus. RecentEmailsSent counts sent
' emails over a recent window through the global g_DBAccess. Shared helpers format exception and
' failure text, add high CPU, memory and database-size figures, build the severity combo column,
' and build the capped display query.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports System.Reflection

Friend Class clsDPMessage
    Inherits clsDPObject

	Public Const Object_ClassNameConst As String = "clsDPMessage"
    Public Const Object_ClassFriendlyNameConst As String = "Message"

    Public Const Storage_TableNameConst As String = "Messages"

    Public Const EmailSubjectSeparator As String = " | "
	Public Const EmailContextSeparator As String = " FOR "
	Public Const EmailMetaTimeStampSeparator As String = " AT "
	Public Const EmailContextListSeparator As String = " ; "
	Public Const EmailBodyDigestSeparator As String = " ; "
	Public Const EmailMetaDigestSeparator As String = " ~ "
	
	''' <summary>
	''' Values 0 to 7 index MessageSeverityString. Severity_Unset at -1 has no string, and
	''' OnePastEnd gives the count used to fill the severity combo.
	''' </summary>
	Public Enum MessageSeverity As Integer
        Severity_Unset = -1
		Severity_Info = 0
		Severity_Warning = 1
		Severity_Error = 2
		Severity_Debug_Info = 3
		Severity_Debug_Error = 4
        Severity_Email = 5
        Severity_Log = 6
        Severity_SMS = 7
        OnePastEnd = 8 ' end of Enum marker
	End Enum
    ''' <summary>
    ''' Position must match the MessageSeverity value; for example, index 2 is "Error" for
    ''' Severity_Error.
    ''' </summary>
    Public Shared MessageSeverityString() As String = {
        "Info",
        "Warning",
        "Error",
        "Debug Info",
        "Debug Error",
        "Email",
        "Log",
        "SMS"
    }

	''' <summary>
	''' Used both as the write limit for Text and, plus one, as the Text column size of 255.
	''' </summary>
	Public Const MESSAGE_MAXLENGTH As Integer = 254
	Public Const MESSAGE_CLIPLENGTH As Integer = MESSAGE_MAXLENGTH - 4		' reserve 4 characters for "..." so it's clear it's been clipped
	Public Const MESSAGE_LENGTHTOLOG As Integer = 1000
	Public Const MESSAGE_EMAIL_MAXLENGTH As Integer = 10000
	Public Const MESSAGE_COMBINED_MAXLENGTH As Integer = 10000
	
	Public Enum MessageEmailedStatus As Integer
		EmailedStatus_NotSent = 0
		EmailedStatus_Sending = 1
		EmailedStatus_Sent = 2
		EmailedStatus_SendFailed = 3
		EmailedStatus_SentInDigest = 4
	End Enum
    ''' <summary>
    ''' Indexed by MessageEmailedStatus value, so NotSent (0) shows as an empty string.
    ''' </summary>
    Public Shared MessageEmailedStatusString() As String = {
        "",
        "Sending",
        "Sent",
        "Send Failed",
        "Sent In Digest"
    }
	
    ' VARIABLES
    Private m_TimeStamp As Date
    Private m_Text As String
    Private m_Severity As MessageSeverity
    Private m_ComputerID As Integer
    Private m_EmailedStatus As MessageEmailedStatus
    Private m_EmailSendTime As Date
    Private m_PartOfMessageID As Integer 'This is the database ID, NOT the index (m_id)

    ' CONSTANTS

    ' This restricts UI to avoid crashes
    Public Const MAXIMUM_MESSAGES_DISPLAYED As Integer = 1000

    ' COLUMN NAMES
    Public Const s_TimeStamp As String = "TimeStamp"
    Public Const s_Text As String = "Text"
    Public Const s_Severity As String = "Severity"
    Public Const s_ComputerID As String = "ComputerID"
    Public Const s_EmailedStatus As String = "EmailedStatus"
    Public Const s_EmailSendTime As String = "EmailSendTime"
    Public Const s_PartOfMessageID As String = "PartOfMessageID"


    ' CONSTRUCTION / DESTRUCTION				
    Public Sub New()
        Call MyBase.New(False)

        ' initialize data
    End Sub

    Public Sub New(dataWrapper As clsDPDataSetWrapper)
        Call MyBase.New(False)

        ' Load data from readable data source
        Call Storage_Reload(dataWrapper, "")
    End Sub

    ''' <summary>
    ''' EmailedStatus is not set here, so it keeps the Integer default, EmailedStatus_NotSent. Now
    ''' gives local time.
    ''' </summary>
    Public Sub New(text As String, severity As MessageSeverity, Optional deferAddToDatabase As Boolean = True, Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing)
        Call MyBase.New(deferAddToDatabase)

        ' Load data from user
        m_ComputerID = MyComputerID()

        m_Text = text
        m_Severity = severity
        m_TimeStamp = Now

        ' optionally add to database immediately
        If Not deferAddToDatabase Then Call Storage_Add(connection)
    End Sub

    Public Overrides Function Clear() As Boolean
        ' reinitialize all of my member variables
        Dim success As Boolean

        success = True

        ' FromOADate(0) is 30 Dec 1899 midnight, the same default the date columns are given in
        ' Storage_VerifyTable_ClassSpecific.
        m_TimeStamp = DateTime.FromOADate(0)
        m_Text = ""
        ' A cleared message resets to Severity_Error, not Severity_Unset.
        m_Severity = MessageSeverity.Severity_Error
        m_ComputerID = 0
        m_EmailedStatus = MessageEmailedStatus.EmailedStatus_NotSent
        m_EmailSendTime = DateTime.FromOADate(0)
        m_PartOfMessageID = 0

        Return success
    End Function

    Public Overrides ReadOnly Property Object_ClassID As ObjectClassIDEnum
        Get
            Return ObjectClassIDEnum.Message
        End Get
    End Property
    Public Overrides ReadOnly Property Object_ClassName As String
        Get
            Return Object_ClassNameConst
        End Get
    End Property
    Public Overrides ReadOnly Property Object_ClassFriendlyName As String
        Get
            Return Object_ClassFriendlyNameConst
        End Get
    End Property
    Public Overrides ReadOnly Property Object_MessageSourceText(Optional useShortName As Boolean = False, Optional includeTypeForEmail As Boolean = False, Optional includeParents As Boolean = False) As String
        Get
            ' CStr formats the time stamp using the current culture's date format.
            Return CStr(m_TimeStamp)
        End Get
    End Property

    Public Overrides ReadOnly Property ReportString As String
        Get
            Return m_Text
        End Get
    End Property
    Public ReadOnly Property ComputerID As Integer
        Get
            Return m_ComputerID
        End Get
    End Property

    Public Property Severity As MessageSeverity
        Get
            Return m_Severity
        End Get
        Set(Value As MessageSeverity)
            m_Severity = Value
        End Set
    End Property

    Public Property Text As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property
    Public Property TimeStamp As Date
        Get
            Return m_TimeStamp
        End Get
        Set(Value As Date)
            m_TimeStamp = Value
        End Set
    End Property
    Public Property EmailedStatus As MessageEmailedStatus
        Get
            Return m_EmailedStatus
        End Get
        Set(Value As MessageEmailedStatus)
            m_EmailedStatus = Value
        End Set
    End Property
    Public Property EmailSendTime As Date
        Get
            Return m_EmailSendTime
        End Get
        Set(value As Date)
            m_EmailSendTime = value
        End Set
    End Property
    ''' <summary>
    ''' Long on the outside, Integer inside; CInt throws OverflowException beyond the Integer range.
    ''' </summary>
    Public Property PartOfMessageID As Long
        Get
            Return m_PartOfMessageID
        End Get
        Set(value As Long)
            m_PartOfMessageID = CInt(value)
        End Set
    End Property

    ' UTILITIES

    Public Function [RecentEmailsSent](Optional periodInMinutes As Integer = 60) As Integer
        Dim cmdStr As String
        Dim success As Boolean
        Dim sendTimeBefore As Date

        success = True

        ' search the last 60 minutes' worth (unless the caller wants a longer/shorter period)
        sendTimeBefore = System.DateTime.Now.AddMinutes(-periodInMinutes)

        cmdStr = "SELECT Count(*) FROM " & Storage_TableName & " WHERE " & _
                 "(((" & Storage_TableName & "." & s_EmailSendTime & ") > " & g_DBAccess.DatabaseValue_Date(sendTimeBefore, True) & ")" & _
                 " AND " & _
                 "((" & Storage_TableName & "." & s_EmailedStatus & ") = " & CInt(MessageEmailedStatus.EmailedStatus_Sent) & "));"

        Dim count As Integer = CInt(g_DBAccess.GetSingleValueAsLong(cmdStr))

        Return count
    End Function

    ''' <summary>
    ''' Writes through HandleChange only when m_ID is positive. An object with no ID returns True
    ''' without writing anything.
    ''' </summary>
    Public Function [SaveEmailStatus](Optional ByRef connection As clsDPDatabaseConnectionWrapper = Nothing) As Boolean
        Dim success As Boolean

        success = True

        ' I know all parents already exist, since I already existed and could record my email status
        If m_ID > 0 Then
            success = HandleChange(connection)
        End If

        Return success
    End Function
			
    ' DATABASE STORAGE AND RETREIVAL

    Protected Overrides Function Storage_Reload_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper, ByRef errorMessage As String) As Boolean
        ' This is only called from the base class Reload function

        Dim success As Boolean

        success = True

        ' Each CType to an enum accepts any stored integer without a range check, so out-of-range
        ' severities load as they are.
        m_Text = CStr(dataWrapper(s_Text))
        m_Severity = CType(dataWrapper(s_Severity), MessageSeverity)
        m_TimeStamp = CDate(dataWrapper(s_TimeStamp))
        m_ComputerID = CInt(dataWrapper(s_ComputerID))
        m_EmailedStatus = CType(dataWrapper(s_EmailedStatus), MessageEmailedStatus)
        m_EmailSendTime = CDate(dataWrapper(s_EmailSendTime))
        m_PartOfMessageID = CInt(dataWrapper(s_PartOfMessageID))

        Return success
    End Function
	
    Public Overrides ReadOnly Property Storage_TableName() As String
        Get
            Return Storage_TableNameConst
        End Get
    End Property
		
    ''' <summary>
    ''' The Messages table gets no extra indices; this always succeeds.
    ''' </summary>
    Protected Overrides Function Storage_VerifyIndices_ClassSpecific(ByRef errorMessage As String, ByRef connection As clsDPDatabaseConnectionWrapper) As Boolean
        Dim success As Boolean

        success = True

        Return success
    End Function

    Protected Overrides Sub Storage_VerifyTable_ClassSpecific(ByRef success As Boolean, ByRef connection As clsDPDatabaseConnectionWrapper, ByRef errorMessage As String, ByRef tableChanged As Boolean)
        ' check to see if the table is OK; add columns if necessary

        Storage_VerifyColumn_String(success, connection, s_Text, MESSAGE_MAXLENGTH + 1, errorMessage, tableChanged, "", False)
        Storage_VerifyColumn_Integer(success, connection, s_Severity, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Date(success, connection, s_TimeStamp, errorMessage, tableChanged, #12/30/1899#)
        Storage_VerifyColumn_Integer(success, connection, s_ComputerID, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Integer(success, connection, s_EmailedStatus, errorMessage, tableChanged, 0, False)
        Storage_VerifyColumn_Date(success, connection, s_EmailSendTime, errorMessage, tableChanged, #12/30/1899#)
        Storage_VerifyColumn_Integer(success, connection, s_PartOfMessageID, errorMessage, tableChanged, 0, False)
    End Sub

    Protected Overrides Function Storage_Write_ClassSpecific(ByRef dataWrapper As clsDPDataSetWrapper) As Boolean
        ' this is only called from the base class write function

        Dim success As Boolean

        success = True

        ' MESSAGE_MAXLENGTH (254) is passed as the length limit for Text, one below the column
        ' size.
        dataWrapper.SetStringValue(s_Text, m_Text, MESSAGE_MAXLENGTH)
        dataWrapper(s_Severity) = m_Severity
        dataWrapper(s_TimeStamp) = m_TimeStamp
        dataWrapper(s_ComputerID) = m_ComputerID
        dataWrapper(s_EmailedStatus) = m_EmailedStatus
        dataWrapper(s_EmailSendTime) = m_EmailSendTime
        dataWrapper(s_PartOfMessageID) = m_PartOfMessageID

        Return success
    End Function

    ' UTILITY FUNCTIONS

    Public Shared Function ComboColumnForMessageSeverity() As clsNDComboColumn
        ' Adds one entry for each value from 0 to OnePastEnd - 1, so Severity_Unset never appears
        ' in the combo.
        Dim combo As New clsNDComboColumn(s_Severity, clsNDComboColumn.ValueTypeEnum.Value_Integer, True)
        For count As Integer = 0 To MessageSeverity.OnePastEnd - 1
            combo.AddComboValue(count, MessageSeverityString(count))
        Next count
        Return combo
    End Function

    ''' <summary>
    ''' Gives "Bar.Foo" for method Foo of class Bar and "Bar.Foo (X)" with subclassName "X". It
    ''' gives "noref.Foo" when there is no reflected type and "nobase" for Nothing.
    ''' </summary>
    Public Shared Function GenerateBaseReferenceText(methodBase As MethodBase, Optional subclassName As String = "") As String
        Dim dpReferenceText As String												' e.g., "ClassName.MethodName"

        ' try to ID the message source as function:class
        If (methodBase IsNot Nothing) Then
            If (methodBase.ReflectedType Is Nothing) Then
                dpReferenceText = "noref." & methodBase.Name
            Else
                ' standard methods in a class or object have a reflected type
                dpReferenceText = methodBase.ReflectedType.Name & "." & methodBase.Name
            End If
        Else
            ' methodBase was bad
            dpReferenceText = "nobase"
        End If

        ' Check to see if there's an additional class name passed
        If (subclassName <> "") Then
            dpReferenceText = dpReferenceText & " (" & subclassName & ")"
        End If

        Return dpReferenceText
    End Function


    ''' <summary>
    ''' Returns an empty string when ex is Nothing, skipping the performance figures. Otherwise it
    ''' builds text like "Exception in Bar.Foo during saving: msg, inner: innerMsg (CPU 90%)".
    ''' </summary>
    Public Shared Function GenerateExceptionMessageText(ex As Exception, methodBase As MethodBase, Optional duringAction As String = "", Optional subclassName As String = "") As String
        Dim reference As String

        reference = ""

        If (ex IsNot Nothing) Then
            ' will almost always call with a base
            reference = "Exception in " & GenerateBaseReferenceText(methodBase, subclassName)

            ' include usual action in progress, if known
            If (duringAction <> "") Then
                reference = reference & " during " & duringAction
            End If

            ' add the exception message proper
            reference = reference & ": " & ex.Message

            If (ex.InnerException IsNot Nothing) Then
                reference = reference & ", inner: " & ex.InnerException.Message
            End If

            reference = reference & GeneratePerformanceText()

            ' if we have an SQL full exception, handle it right away
            If (TypeOf (ex) Is SqlException) AndAlso (CType(ex, SqlException).Number = 1105) Then
                reference = "DATABASE FULL: " & reference		' this type of error easier to detect via message than StatusFlags.DatabaseFull
                Call Engine_HandleDatabaseFull("")
            End If
        End If
        Return reference
    End Function

    ''' <summary>
    ''' For example, "Failed in Bar.Foo (X) - note", followed by any performance figures.
    ''' </summary>
    Public Shared Function GenerateFailMessageText(methodBase As MethodBase, Optional note As String = "", Optional subclassName As String = "") As String
        Dim failMessageText As String

        failMessageText = "Failed in " & GenerateBaseReferenceText(methodBase, subclassName)
        If (note <> "") Then
            failMessageText = failMessageText & " - " & note
        End If
        failMessageText = failMessageText & GeneratePerformanceText()
        Return failMessageText
    End Function
    ''' <summary>
    ''' The string overload joins the subclass with a dot instead of parentheses, giving "Failed in
    ''' Save.X - note".
    ''' </summary>
    Public Shared Function GenerateFailMessageText(methodName As String, Optional note As String = "", Optional subclassName As String = "") As String
        Dim failMessageText As String

        failMessageText = "Failed in " & methodName
        If (subclassName <> "") Then
            failMessageText &= "." & subclassName
        End If
        If (note <> "") Then
            failMessageText = failMessageText & " - " & note
        End If
        failMessageText = failMessageText & GeneratePerformanceText()
        Return failMessageText
    End Function

    ''' <summary>
    ''' Only metrics above 75 percent are reported. For example, CPU 80 and memory 90 give " (CPU
    ''' 80%,MEM 90%)", and nothing high gives an empty string. The leading space lets callers append
    ''' the text directly.
    ''' </summary>
    Public Shared Function GeneratePerformanceText() As String
        Dim text As String
        Dim CPUUsage As Single
        Dim memoryInUse As Double
        Dim DBPercentFull As Double

        text = ""

        ' Any exception from a metric is swallowed. Whatever text was already built is kept and
        ' still closed with ")" below.
        Try
            CPUUsage = Performance_CPUUsagePercent()
            If (CPUUsage > 75) Then
                If (text = "") Then
                    text = text & " ("
                Else
                    text = text & ","
                End If
                text = text & "CPU " & CPUUsage.ToString & "%"
            End If
            ' The memory fraction is scaled to a percentage; 0.9 becomes 90.
            memoryInUse = Performance_PercentComputerMemoryInUse() * 100
            If (memoryInUse > 75) Then
                If (text = "") Then
                    text = text & " ("
                Else
                    text = text & ","
                End If
                text = text & "MEM " & CInt(memoryInUse).ToString & "%"
            End If
            ' The database check is skipped when g_DBAccess is Nothing, so this helper also works
            ' before database access exists.
            If g_DBAccess IsNot Nothing Then
                DBPercentFull = g_DBAccess.DatabasePercentMaxSize() * 100
                If (DBPercentFull > 75) Then
                    If (text = "") Then
                        text = text & " ("
                    Else
                        text = text & ","
                    End If
                    text = text & "DB " & CInt(DBPercentFull).ToString & "%"
                End If
            End If
        Catch ex As Exception
        End Try

        If text <> "" Then
            text = text & ")"
        End If

        Return text
    End Function

    Public Shared Function QueryStringForDisplay() As String
        ' Returns the newest 1000 messages by descending ID. The inner join drops messages whose
        ' ComputerID has no matching Computers row.
        Return "SELECT TOP " & MAXIMUM_MESSAGES_DISPLAYED & " " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Date", Storage_TableNameConst, s_TimeStamp, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("Computer", "Computers", "ComputerName", True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery(Object_ClassFriendlyNameConst, Storage_TableNameConst, s_Text, True) & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery(s_Severity, Storage_TableNameConst, s_Severity, False) & _
                " FROM (" & Storage_TableNameConst & " INNER JOIN Computers ON " & _
                clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ComputerID, False) & " = " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", "Computers", s_ID, False) & ")" & _
                " ORDER BY " & clsDPDatabaseAccess.ConstructColumnNameForQuery("", Storage_TableNameConst, s_ID, False) & " DESC"
    End Function

End Class
