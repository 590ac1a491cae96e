' STAND-IN for com.softwarekey.Client.Utils of the SoftwareKey Protection PLUS .NET SDK
' (InternetConnectionInformation, WebFormCall), which no registry serves. Nothing here opens a
' connection.

Imports System.Net

Namespace com.softwarekey.Client.Utils

    ''' <summary>
    ''' Proxy information for one licence server URL, taken from the system proxy settings.
    ''' </summary>
    Public Class InternetConnectionInformation
        Private ReadOnly m_Proxy As IWebProxy

        Public Sub New(ByVal url As String)
            m_Proxy = WebRequest.GetSystemWebProxy()
        End Sub

        Public ReadOnly Property Proxy() As IWebProxy
            Get
                Return m_Proxy
            End Get
        End Property

        ''' <summary>
        ''' Proxy authentication can only be demanded by a proxy in a request; the stand-in sends
        ''' none, so it is never required.
        ''' </summary>
        Public ReadOnly Property ProxyAuthenticationRequired() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The test request is never sent, so it never succeeds.
        ''' </summary>
        Public Function RunTestRequest() As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' A call that posts a web form to a licence server URL.
    ''' </summary>
    Public Class WebFormCall
        ''' <summary>
        ''' Nothing is ever posted, so the URL is not kept.
        ''' </summary>
        Public Sub New(ByVal url As String)
        End Sub

        Public Property Proxy() As IWebProxy
    End Class

End Namespace
