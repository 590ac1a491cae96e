Imports System.Configuration
Imports System.Net
Imports System.Threading

''' <summary>
''' The news list of the main dashboard. The list is fetched once, on a background thread, from
''' the address in the appSettings key "OnlineContentAddress" of the program's configuration file
''' (http, https or file). An http(s) request carries the product, version, build, beta and the
''' licence end date, so the server can choose the items. Without an address nothing is fetched
''' and the status is MaximumInternetError at once.
''' The answer is XML: &lt;OnlineContent&gt;&lt;Element URL="..." LongDescription="..."/&gt;...&lt;/OnlineContent&gt;.
''' </summary>
Public Class clsNDOnlineContent

    Private Const ONLINECONTENT_ADDRESS_SETTING As String = "OnlineContentAddress"
    ''' <summary>
    ''' Failed requests in a row after which no more are made.
    ''' </summary>
    Private Const MAXIMUM_INTERNET_ERRORS As Integer = 3
    Private Const REQUEST_TIMEOUT_MILLISECONDS As Integer = 15000

    ''' <summary>
    ''' States below MaximumInternetError mean the content may still come; from MaximumInternetError
    ''' on nothing more is requested.
    ''' </summary>
    Public Enum OnlineContentStatusEnum
        NotRequested
        Requesting
        ''' <summary>The last request failed; the next GetOnlineContentList asks again.</summary>
        InternetError
        ''' <summary>Requests failed MAXIMUM_INTERNET_ERRORS times in a row, or no address is set.</summary>
        MaximumInternetError
        ContentReceived
    End Enum

    Public Class OnlineContentElement
        Public m_LongDescription As String = ""
        Public m_URL As String = ""
    End Class

    Private ReadOnly m_Lock As New Object
    Private m_Status As OnlineContentStatusEnum = OnlineContentStatusEnum.NotRequested
    Private m_ErrorCount As Integer = 0
    Private m_LastErrorMessage As String = ""
    Private m_ContentList As New List(Of OnlineContentElement)

    Private m_Product As Integer
    Private m_MajorVersion As Integer
    Private m_BuildNumber As Integer
    Private m_BetaNumber As Integer
    Private m_EffectiveEndDate As Date

    Public Sub New(ByVal product As clsNDLicensing_Enums.RalmeLio, ByVal majorVersion As Integer, ByVal buildNumber As Integer, ByVal betaNumber As Integer, ByVal effectiveEndDate As Date)
        m_Product = CInt(product)
        m_MajorVersion = majorVersion
        m_BuildNumber = buildNumber
        m_BetaNumber = betaNumber
        m_EffectiveEndDate = effectiveEndDate
    End Sub

    ''' <summary>
    ''' Returns the items received so far (empty until they arrive) and starts a request when none
    ''' was made yet or the last one failed. forceRefresh asks again even after content arrived or
    ''' the requests were given up.
    ''' </summary>
    Public Function GetOnlineContentList(ByVal forceRefresh As Boolean) As List(Of OnlineContentElement)
        SyncLock m_Lock
            If forceRefresh AndAlso m_Status <> OnlineContentStatusEnum.Requesting Then
                m_Status = OnlineContentStatusEnum.NotRequested
                m_ErrorCount = 0
            End If
            If m_Status = OnlineContentStatusEnum.NotRequested OrElse m_Status = OnlineContentStatusEnum.InternetError Then
                StartRequest()
            End If
            Return New List(Of OnlineContentElement)(m_ContentList)
        End SyncLock
    End Function

    Public Function GetOnlineContentStatus() As OnlineContentStatusEnum
        SyncLock m_Lock
            Return m_Status
        End SyncLock
    End Function

    Public ReadOnly Property LastErrorMessage() As String
        Get
            SyncLock m_Lock
                Return m_LastErrorMessage
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Opens the address of the item whose description is name. Returns False when there is no
    ''' such item or the browser cannot be started.
    ''' </summary>
    Public Function VisitOnlineContentByName(ByVal name As String) As Boolean
        Dim url As String = ""
        SyncLock m_Lock
            For Each element As OnlineContentElement In m_ContentList
                If element.m_LongDescription = name Then
                    url = element.m_URL
                    Exit For
                End If
            Next
        End SyncLock

        If url = "" Then Return False
        Return FileSystem_DisplayURLInBrowser(url, True)
    End Function

    ''' <summary>
    ''' Called under m_Lock.
    ''' </summary>
    Private Sub StartRequest()
        Dim address As String = ""
        Try
            address = ConfigurationManager.AppSettings(ONLINECONTENT_ADDRESS_SETTING)
        Catch ex As Exception
            address = ""
        End Try

        If address Is Nothing OrElse address.Trim = "" Then
            m_Status = OnlineContentStatusEnum.MaximumInternetError
            m_LastErrorMessage = "No address for online content is configured."
            Exit Sub
        End If

        m_Status = OnlineContentStatusEnum.Requesting
        Dim requestThread As New Thread(AddressOf Thread_RequestContent)
        requestThread.IsBackground = True
        requestThread.Name = "Online Content"
        requestThread.Start(RequestAddress(address.Trim))
    End Sub

    Private Function RequestAddress(ByVal address As String) As String
        If address.StartsWith("http:", StringComparison.OrdinalIgnoreCase) OrElse address.StartsWith("https:", StringComparison.OrdinalIgnoreCase) Then
            address &= If(address.Contains("?"), "&", "?")
            address &= "product=" & m_Product.ToString(Globalization.CultureInfo.InvariantCulture)
            address &= "&version=" & m_MajorVersion.ToString(Globalization.CultureInfo.InvariantCulture)
            address &= "&build=" & m_BuildNumber.ToString(Globalization.CultureInfo.InvariantCulture)
            address &= "&beta=" & m_BetaNumber.ToString(Globalization.CultureInfo.InvariantCulture)
            address &= "&enddate=" & m_EffectiveEndDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
        End If
        Return address
    End Function

    Private Sub Thread_RequestContent(ByVal addressObject As Object)
        Dim contentList As New List(Of OnlineContentElement)
        Dim errorMessage As String = ""

        Try
            Dim request As WebRequest = WebRequest.Create(CStr(addressObject))
            request.Timeout = REQUEST_TIMEOUT_MILLISECONDS
            Dim document As New XmlDocument
            Using response As WebResponse = request.GetResponse(), stream As IO.Stream = response.GetResponseStream()
                document.Load(stream)
            End Using
            For Each node As XmlNode In document.SelectNodes("/OnlineContent/Element")
                Dim element As New OnlineContentElement
                If node.Attributes("LongDescription") IsNot Nothing Then element.m_LongDescription = node.Attributes("LongDescription").Value
                If node.Attributes("URL") IsNot Nothing Then element.m_URL = node.Attributes("URL").Value
                If element.m_LongDescription <> "" Then contentList.Add(element)
            Next
        Catch ex As Exception
            errorMessage = ex.Message
            If errorMessage = "" Then errorMessage = ex.GetType.Name
        End Try

        SyncLock m_Lock
            If errorMessage = "" Then
                m_ContentList = contentList
                m_ErrorCount = 0
                m_LastErrorMessage = ""
                m_Status = OnlineContentStatusEnum.ContentReceived
            Else
                m_ErrorCount += 1
                m_LastErrorMessage = errorMessage
                If m_ErrorCount >= MAXIMUM_INTERNET_ERRORS Then
                    m_Status = OnlineContentStatusEnum.MaximumInternetError
                Else
                    m_Status = OnlineContentStatusEnum.InternetError
                End If
            End If
        End SyncLock
    End Sub

End Class
