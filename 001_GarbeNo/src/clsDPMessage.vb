' Holds one stored message record (time stamp, text, severity, computer ID, e-mail status and send
' time, and a PartOfMessageID link), plus shared helpers that turn reflection data into diagnostic
' text. GenerateExceptionMessageText and the MethodBase overload of GenerateFailMessageText both
' build their caller reference through GenerateBaseReferenceText, so all three produce the same
' "Type.Method" form. The string overload of GenerateFailMessageText formats its text by itself
' instead. The constants supply field names, separators and length limits for code outside this
' class.
Imports System.Reflection
Friend Class clsDPMessage

    ''' <summary>
    ''' Values 0 to 7 index MessageSeverityString, so OnePastEnd (8) equals the number of named
    ''' severities; Severity_Unset (-1) has no string entry.
    ''' </summary>
    Public Enum MessageSeverity
        Severity_Unset = -1
        Severity_Info = 0
        Severity_Warning = 1
        Severity_Error = 2
        Severity_Debug_Info = 3
        Severity_Debug_Error = 4
        Severity_Email = 5
        Severity_Log = 6
        Severity_SMS = 7
        OnePastEnd = 8
    End Enum

    ''' <summary>
    ''' Each value is also an index into MessageEmailedStatusString, where EmailedStatus_NotSent (0)
    ''' maps to an empty string.
    ''' </summary>
    Public Enum MessageEmailedStatus
        EmailedStatus_NotSent = 0
        EmailedStatus_Sending = 1
        EmailedStatus_Sent = 2
        EmailedStatus_SendFailed = 3
        EmailedStatus_SentInDigest = 4
    End Enum

    Public Const Object_ClassNameConst As String = "clsDPMessage"
    Public Const Object_ClassFriendlyNameConst As String = "Message"

    Public Const Storage_TableNameConst As String = "Messages"

    Public Const EmailSubjectSeparator As String = " | "
    Public Const EmailContextSeparator As String = " FOR "
    Public Const EmailMetaTimeStampSeparator As String = " AT "
    Public Const EmailContextListSeparator As String = " ; "
    Public Const EmailBodyDigestSeparator As String = " ; "
    Public Const EmailMetaDigestSeparator As String = " ~ "

    Public Const MESSAGE_MAXLENGTH As Integer = 254
    Public Const MESSAGE_CLIPLENGTH As Integer = 250
    Public Const MESSAGE_LENGTHTOLOG As Integer = 1000
    Public Const MESSAGE_EMAIL_MAXLENGTH As Integer = 10000
    Public Const MESSAGE_COMBINED_MAXLENGTH As Integer = 10000
    Public Const MAXIMUM_MESSAGES_DISPLAYED As Integer = 1000

    ''' <summary>
    ''' Indexing with Severity_Unset or OnePastEnd is out of range and throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Shared MessageSeverityString() As String = {"Info", "Warning", "Error", "Debug Info", "Debug Error", "Email", "Log", "SMS"}
    Public Shared MessageEmailedStatusString() As String = {"", "Sending", "Sent", "Send Failed", "Sent In Digest"}

    Private m_TimeStamp As Date

    Private m_Text As String

    Private m_Severity As MessageSeverity

    Private m_ComputerID As Integer

    Private m_EmailedStatus As MessageEmailedStatus

    Private m_EmailSendTime As Date

    Private m_PartOfMessageID As Integer

    ''' <summary>
    ''' These names match the private fields above one for one.
    ''' </summary>
    Public Const s_TimeStamp As String = "TimeStamp"
    Public Const s_Text As String = "Text"
    Public Const s_Severity As String = "Severity"
    Public Const s_ComputerID As String = "ComputerID"
    Public Const s_EmailedStatus As String = "EmailedStatus"
    Public Const s_EmailSendTime As String = "EmailSendTime"
    Public Const s_PartOfMessageID As String = "PartOfMessageID"

    Public Sub New()
    End Sub

    ReadOnly Property ComputerID() As Integer
        Get
            Return Me.m_ComputerID
        End Get
    End Property

    Property Severity() As MessageSeverity
        Get
            Return Me.m_Severity
        End Get
        Set(ByVal Value As MessageSeverity)
            Me.m_Severity = Value
        End Set
    End Property

    Property Text() As String
        Get
            Return Me.m_Text
        End Get
        Set(ByVal Value As String)
            Me.m_Text = Value
        End Set
    End Property

    Property TimeStamp() As Date
        Get
            Return Me.m_TimeStamp
        End Get
        Set(ByVal Value As Date)
            Me.m_TimeStamp = Value
        End Set
    End Property

    Property EmailedStatus() As MessageEmailedStatus
        Get
            Return Me.m_EmailedStatus
        End Get
        Set(ByVal Value As MessageEmailedStatus)
            Me.m_EmailedStatus = Value
        End Set
    End Property

    Property EmailSendTime() As Date
        Get
            Return Me.m_EmailSendTime
        End Get
        Set(ByVal Value As Date)
            Me.m_EmailSendTime = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is exposed as Long but stored as Integer, so CInt throws OverflowException on
    ''' values outside the Integer range, for example 3000000000.
    ''' </summary>
    Property PartOfMessageID() As Long
        Get
            Return Me.m_PartOfMessageID
        End Get
        Set(ByVal Value As Long)
            Me.m_PartOfMessageID = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Builds the "Type.Method" reference text, for example "clsFoo.Save", or "clsFoo.Save (Child)"
    ''' when a subclass name is given; a missing MethodBase yields "nobase", and a missing
    ''' ReflectedType yields "noref.Save".
    ''' </summary>
    Public Shared Function GenerateBaseReferenceText(ByVal methodBase As MethodBase, Optional ByVal subclassName As String = "") As String

        Dim returnString As String

        If Not methodBase Is Nothing Then
            If methodBase.ReflectedType Is Nothing Then
                returnString = "noref." & methodBase.Name
            Else
                returnString = methodBase.ReflectedType.Name & "." & methodBase.Name
            End If
        Else
            returnString = "nobase"
        End If
        ' A Nothing subclassName compares equal to "" in VB, so it also adds nothing.
        If subclassName <> "" Then
            returnString = returnString & " (" & subclassName & ")"
        End If

        Return returnString

    End Function

    ''' <summary>
    ''' Returns "" whenever ex is Nothing, whatever the other arguments are; otherwise the text
    ''' reads, for example, "Exception in clsFoo.Save during load: msg, inner: innerMsg".
    ''' </summary>
    Public Shared Function GenerateExceptionMessageText(ByVal ex As Exception, ByVal methodBase As MethodBase, Optional ByVal duringAction As String = "", Optional ByVal subclassName As String = "") As String

        Dim returnString As String
        Dim tempString As String

        returnString = ""
        If Not ex Is Nothing Then
            tempString = "Exception in " & clsDPMessage.GenerateBaseReferenceText(methodBase, subclassName)
            If duringAction <> "" Then
                tempString = tempString & " during " & duringAction
            End If
            tempString = tempString & ": " & ex.Message
            ' Only the first level of InnerException is included; deeper nested exceptions are
            ' dropped.
            If Not ex.InnerException Is Nothing Then
                tempString = tempString & ", inner: " & ex.InnerException.Message
            End If
            returnString = tempString
        End If

        Return returnString

    End Function

    Public Shared Function GenerateFailMessageText(ByVal methodBase As MethodBase, Optional ByVal note As String = "", Optional ByVal subclassName As String = "") As String

        Dim returnString As String

        ' The note is appended after " - ", giving for example "Failed in clsFoo.Save (Child) -
        ' timeout".
        returnString = "Failed in " & clsDPMessage.GenerateBaseReferenceText(methodBase, subclassName)
        If note <> "" Then
            returnString = returnString & " - " & note
        End If

        Return returnString

    End Function

    ''' <summary>
    ''' Unlike the MethodBase overload, the subclass is joined with "." instead of being placed in
    ''' parentheses, for example "Failed in Save.Child - timeout".
    ''' </summary>
    Public Shared Function GenerateFailMessageText(ByVal methodName As String, Optional ByVal note As String = "", Optional ByVal subclassName As String = "") As String

        Dim returnString As String

        returnString = "Failed in " & methodName
        If subclassName <> "" Then
            returnString = returnString & "." & subclassName
        End If
        If note <> "" Then
            returnString = returnString & " - " & note
        End If

        Return returnString

    End Function


End Class
