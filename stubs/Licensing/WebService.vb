' STAND-IN for the SOAP web service clients of the SoftwareKey Protection PLUS .NET SDK
' (com.softwarekey.Client.WebService: XmlActivationService, XmlLicenseService,
' XmlLicenseFileService, XmlNetworkFloatingService), which no registry serves. They keep the Url
' and Proxy of a SOAP client but send nothing: every request is answered in-process by
' LicenseServerStandIn, which always refuses.

Namespace com.softwarekey.Client.WebService

    ''' <summary>
    ''' Activation service: claims (activates) and releases (deactivates) an installation of a
    ''' licence. Requests and answers are XML text.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="XmlActivationServiceSoap", [Namespace]:="urn:licence-server-stand-in")>
    Public Class XmlActivationService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Function ActivateInstallation(ByVal xmlRequest As String) As String
            Return LicenseServerStandIn.Answer("ActivateInstallation", xmlRequest)
        End Function

        Public Function DeactivateInstallation(ByVal xmlRequest As String) As String
            Return LicenseServerStandIn.Answer("DeactivateInstallation", xmlRequest)
        End Function
    End Class

    ''' <summary>
    ''' Licence service: reports the status of an installation held on this computer.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="XmlLicenseServiceSoap", [Namespace]:="urn:licence-server-stand-in")>
    Public Class XmlLicenseService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Function CheckInstallationStatus(ByVal xmlRequest As String) As String
            Return LicenseServerStandIn.Answer("CheckInstallationStatus", xmlRequest)
        End Function
    End Class

    <System.Web.Services.WebServiceBinding(Name:="XmlLicenseFileServiceSoap", [Namespace]:="urn:licence-server-stand-in")>
    Public Class XmlLicenseFileService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

    <System.Web.Services.WebServiceBinding(Name:="XmlNetworkFloatingServiceSoap", [Namespace]:="urn:licence-server-stand-in")>
    Public Class XmlNetworkFloatingService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
