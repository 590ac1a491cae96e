Imports com.softwarekey.Client.WebService
Imports com.softwarekey.Client.WebService.XmlActivationService
Imports com.softwarekey.Client.WebService.XmlLicenseService
Imports com.softwarekey.Client.WebService.XmlLicenseFileService
Imports com.softwarekey.Client.WebService.XmlNetworkFloatingService
Imports com.softwarekey.Client.Compatibility.ProtectionPLUS4
Imports System.Net
Imports com.softwarekey.Client.Licensing
Imports com.softwarekey.Client.Utils

''' <summary>
''' Builds SoftwareKey web service clients and web form calls aimed at one licensing server. Each
''' one gets the shared proxy once any required proxy authentication has succeeded.
''' </summary>
Friend Class clsNDLicensing_WebServiceHelper

#Region "Constants"
    'Protection Plus 4 URLs
    Private Const URL_SOLO_SERVER As String = "https://licensing.example/solo/"

    'ManualRequest is used for opening a browser to a designated place. Will open Manual Request Page.
    Private Const m_ManualRequestUrl As String = URL_SOLO_SERVER & "customers/ManualRequest.aspx"

    'These are used for triggering SDK calls. All API calls are pointed to the deployed web services.
    Private Const m_XmlActivationServiceUrl As String = URL_SOLO_SERVER & "webservices/XmlActivationService.asmx"
    Private Const m_XmlLicenseServiceUrl As String = URL_SOLO_SERVER & "webservices/XmlLicenseService.asmx"
    Private Const m_XmlLicenseFileServiceUrl As String = URL_SOLO_SERVER & "webservices/XmlLicenseFileService.asmx"
    Private Const m_XmlNetworkFloatingServiceUrl As String = URL_SOLO_SERVER & "webservices/XmlNetworkFloatingService.asmx"

    Private Const m_PostEvalDataUrl As String = URL_SOLO_SERVER & "products/trialsignup.asp"
    Private Const m_GetLicenseInfo1Url As String = URL_SOLO_SERVER & "customers/getlicenseinfo1.asp"
    Private Const m_GetLicenseStatusUrl As String = URL_SOLO_SERVER & "customers/getlicensestatus.asp"
    Private Const m_GetRegDataUrl As String = URL_SOLO_SERVER & "customers/getregdata.asp"
    Private Const m_GetTcDataUrl As String = URL_SOLO_SERVER & "unlock/getcode.asp"
    Private Const m_PostRegDataUrl As String = URL_SOLO_SERVER & "postings/postregdata.asp"

#End Region ' Constants

#Region "Variables"
    Private m_ConnectionInformation As InternetConnectionInformation = Nothing
    Private m_ProxyAuthenticationCredentials As NetworkCredential = Nothing
    ''' <summary>
    ''' Starts as success, and no member of this class changes it.
    ''' </summary>
    Private m_LastError As New LicenseError(LicenseError.ErrorCategoryConstants.General_Success)

#End Region ' Variables

#Region "Constructor & Initialization"

    Public Sub New()
        Me.Initialize()
    End Sub

    Private Sub Initialize()
        ' ProxyAuthenticationRequired, the shared Proxy and RunTestRequest all come from this
        ' object, which is built on the activation service URL.
        m_ConnectionInformation = New InternetConnectionInformation(m_XmlActivationServiceUrl)
    End Sub

    Private Function InitializeProxyAuthenticationCredentials() As Boolean

        If Not m_ProxyAuthenticationCredentials Is Nothing Then
            Return True
        End If

        Return Me.ShowProxyAuthenticationCredentialsDialog()

    End Function

#End Region ' Constructor & Initialization

#Region "Private Methods"

    ''' <summary>
    ''' Must return True only after storing credentials in m_ProxyAuthenticationCredentials, because
    ''' InitializeProxyObject puts that field on the proxy straight after a True result. False is
    ''' taken as the user cancelling.
    ''' </summary>
    Private Function ShowProxyAuthenticationCredentialsDialog() As Boolean
        'This is where the application would request the user's proxy auth credentials.
        Return False
    End Function

    ''' <summary>
    ''' Returns False only when proxy authentication is cancelled. When no authentication is
    ''' required, the client's proxy is left at its default.
    ''' </summary>
    Private Function InitializeWebServiceObject(ByRef ws As Web.Services.Protocols.SoapHttpClientProtocol) As Boolean

        'Before using the proxy, we need to set proxy authentication
        'So that it can authenticate the user for Internet access.

        Dim proxy As IWebProxy = Nothing
        If Not InitializeProxyObject(proxy) Then
            Return False
        End If

        If Not proxy Is Nothing Then
            ws.Proxy = proxy
        End If

        Return True
    End Function

    ''' <summary>
    ''' Applies the same proxy rules as InitializeWebServiceObject, here to a form-post call.
    ''' </summary>
    Private Function InitializeWebFormCall(ByRef wfc As WebFormCall) As Boolean

        'Before using the proxy, we need to set proxy authentication
        'So that it can authenticate the user for Internet access.

        Dim proxy As IWebProxy = Nothing
        If Not InitializeProxyObject(proxy) Then
            Return False
        End If

        If Not proxy Is Nothing Then
            wfc.Proxy = CType(proxy, IWebProxy)
        End If

        Return True
    End Function

    Private Function InitializeProxyObject(ByRef proxy As IWebProxy) As Boolean

        ' Cleared first so that callers get Nothing, and keep their own default proxy, when no
        ' authentication is required.
        proxy = Nothing
        If m_ConnectionInformation.ProxyAuthenticationRequired Then

            ' Once credentials are held, the dialog and the test request are skipped on every
            ' later call.
            If m_ProxyAuthenticationCredentials Is Nothing Then
                Dim success As Boolean
                Dim testResults As Boolean

                ' There is no retry limit. The loop ends only when a test request succeeds or the
                ' dialog returns False.
                testResults = False
                success = True

                'Loop through, checking for authentication save or cancel
                Do
                    'If dialog has previously showed, we need to reset the credentials that were filled in
                    Me.ResetProxyAuthenticationCredentials()

                    success = Me.ShowProxyAuthenticationCredentialsDialog()

                    'Check whether they have chosen to cancel out and if so break the loop
                    If Not success Then
                        ' If the user chooses to cancel, stop trying and return an error
                        Return False
                    End If

                    ' Credentials go on the proxy before the test so that the test request
                    ' actually uses them.
                    m_ConnectionInformation.Proxy.Credentials = CType(m_ProxyAuthenticationCredentials, ICredentials)

                    'Send test request for proxy.
                    'This will assure that by setting the proxy username and password it can authenticate to a Web Service.
                    testResults = m_ConnectionInformation.RunTestRequest()

                Loop While (Not (testResults))

            End If

            ' All clients share this one proxy instance, so its credentials apply to every later
            ' call.
            proxy = m_ConnectionInformation.Proxy
        End If

        Return True
    End Function

#End Region ' Private Methods

#Region "Properties"

    Public ReadOnly Property ConnectionInformation() As InternetConnectionInformation
        'Returns the populated reference to the proxy info.
        Get
            Return m_ConnectionInformation
        End Get
    End Property

    Public ReadOnly Property LastError() As LicenseError
        Get
            Return m_LastError
        End Get
    End Property

    Public Property ProxyAuthenticationCredentials() As NetworkCredential
        Get
            Return m_ProxyAuthenticationCredentials
        End Get
        Set(ByVal value As NetworkCredential)
            m_ProxyAuthenticationCredentials = value
        End Set
    End Property

#End Region ' Properties

#Region "Public Methods"

    Public Shared Sub OpenManualRequestUrl()
        ' Process.Start on a URL opens it in the default browser. The method is Shared, so no
        ' instance or proxy setup is involved.
        Process.Start(m_ManualRequestUrl)
    End Sub

    Public Sub ResetProxyAuthenticationCredentials()
        m_ProxyAuthenticationCredentials = Nothing
    End Sub

    ''' <summary>
    ''' Every Create method returns Nothing when proxy authentication is cancelled, so callers must
    ''' check the result. The URL is set before proxy setup and replaces the client's default.
    ''' </summary>
    Public Function CreateXmlActivationServiceObject() As XmlActivationService

        Dim xas As New XmlActivationService()
        xas.Url = m_XmlActivationServiceUrl

        If Not InitializeWebServiceObject(xas) Then
            Return Nothing
        End If

        Return xas
    End Function

    Public Function CreateXmlLicenseServiceObject() As XmlLicenseService

        Dim xls As New XmlLicenseService()
        xls.Url = m_XmlLicenseServiceUrl

        If Not InitializeWebServiceObject(xls) Then
            Return Nothing
        End If

        Return xls
    End Function

    Public Function CreateXmlLicenseFileServiceObject() As XmlLicenseFileService

        Dim xls As New XmlLicenseFileService()
        xls.Url = m_XmlLicenseFileServiceUrl

        If Not InitializeWebServiceObject(xls) Then
            Return Nothing
        End If

        Return xls
    End Function

    Public Function CreateXmlNetworkFloatingServiceObject() As XmlNetworkFloatingService

        Dim xls As New XmlNetworkFloatingService()
        xls.Url = m_XmlNetworkFloatingServiceUrl

        If Not InitializeWebServiceObject(xls) Then
            Return Nothing
        End If

        Return xls
    End Function

    Public Function CreateGetLicenseStatusObject() As GetLicenseStatus

        ' Web form calls take their URL in the constructor rather than through a Url property.
        Dim gls As New GetLicenseStatus(m_GetLicenseStatusUrl)

        If Not InitializeWebFormCall(gls) Then
            Return Nothing
        End If

        Return gls
    End Function

    ''' <summary>
    ''' Uses the GetRegData type, like CreateGetRegDataObject; only the target URL differs.
    ''' </summary>
    Public Function CreateGetLicenseInfo1Object() As GetRegData

        Dim grd As New GetRegData(m_GetLicenseInfo1Url)

        If Not InitializeWebFormCall(grd) Then
            Return Nothing
        End If

        Return grd
    End Function

    Public Function CreateGetRegDataObject() As GetRegData

        Dim grd As New GetRegData(m_GetRegDataUrl)

        If Not InitializeWebFormCall(grd) Then
            Return Nothing
        End If

        Return grd
    End Function

    Public Function CreateGetTcDataObject() As GetTcData

        Dim gtd As New GetTcData(m_GetTcDataUrl)

        If Not InitializeWebFormCall(gtd) Then
            Return Nothing
        End If

        Return gtd
    End Function

    Public Function CreatePostEvalDataObject() As PostEvalData

        Dim ped As New PostEvalData(m_PostEvalDataUrl)

        If Not InitializeWebFormCall(ped) Then
            Return Nothing
        End If

        Return ped
    End Function

    Public Function CreatePostRegDataObject() As PostRegData

        Dim prd As New PostRegData(m_PostRegDataUrl)

        If Not InitializeWebFormCall(prd) Then
            Return Nothing
        End If

        Return prd
    End Function

#End Region ' Public Methods

End Class
