Imports System.Xml.Linq
Imports com.softwarekey.Client.WebService

''' <summary>
''' Licence state of this computer. A product's level comes only from the licence server's answer
''' about an installation claimed from that server (clsNDLicensing_WebServiceHelper); with no
''' installation held the product is Unset. The customer's licence list, evaluation requests (with
''' the registration details), password e-mails and failed prospects go through the WelbeRa web
''' service. Registration details, the confirmed login and the claimed installation IDs are kept in
''' the per-user settings of the program; nothing kept here grants a level by itself.
''' </summary>
Public Class clsNDLicensing

#Region "Constants"
    Private Const SECTION_REGISTRATION As String = "Registration"
    Private Const SECTION_LICENSING As String = "Licensing"

    ''' <summary>
    ''' Password of the WelbeRa service itself. It is not held in this tree, so none is sent.
    ''' </summary>
    Private Const WELBERA_SERVER_PASSWORD As String = ""

    ''' <summary>
    ''' Answer code of the licence server for an accepted request.
    ''' </summary>
    Private Const RESULT_SUCCESS As Integer = 0

    Private Const NO_DATE As Date = #1/1/1900#
#End Region

#Region "Product List Element"
    ''' <summary>
    ''' One licence of the customer, as listed by the licence web service, with the activations of
    ''' it held on this computer.
    ''' </summary>
    Public Class NDProductListElement
        Public m_ActivationsHeldLocally As Integer = 0

        Friend ProductID As Integer = 0
        Friend LicenseID As String = ""
        Friend IsEvaluation As Boolean = False
        Friend ActivationsAvailable As Integer = 0
        Private m_Activations As Integer = 0
        Private m_Description As String = ""

        Friend Sub New(ByVal licence As XElement)
            ProductID = CInt(Val(ValueOf(licence, "ProductID")))
            LicenseID = ValueOf(licence, "LicenseID")
            m_Description = ValueOf(licence, "Description")
            m_Activations = CInt(Val(ValueOf(licence, "Activations")))
            ActivationsAvailable = CInt(Val(ValueOf(licence, "ActivationsAvailable")))
            IsEvaluation = (ValueOf(licence, "Evaluation").ToLowerInvariant() = "true")
            If m_Description = "" Then m_Description = "Product " & ProductID
        End Sub

        Public Function HeldLocally() As Boolean
            Return (m_ActivationsHeldLocally > 0)
        End Function

        Public Function AllowsMultipleActivations() As Boolean
            Return (m_Activations > 1)
        End Function

        ''' <summary>
        ''' Activations this computer could hold: those it holds plus those still unclaimed.
        ''' </summary>
        Public Function MaximumActivationsAvailableLocally() As Integer
            Return m_ActivationsHeldLocally + ActivationsAvailable
        End Function

        Public Function Description(ByVal includeActivations As Boolean) As String
            If includeActivations AndAlso AllowsMultipleActivations() Then
                Return m_Description & " (" & m_ActivationsHeldLocally & " of " & m_Activations & " activations on this computer)"
            End If
            Return m_Description
        End Function

        ''' <summary>
        ''' A value given either as an attribute or as a child element; "" when absent.
        ''' </summary>
        Friend Shared Function ValueOf(ByVal element As XElement, ByVal name As String) As String
            If element.Attribute(name) IsNot Nothing Then Return element.Attribute(name).Value
            If element.Element(name) IsNot Nothing Then Return element.Element(name).Value
            Return ""
        End Function
    End Class
#End Region

#Region "Member Variables"
    ''' <summary>
    ''' The licence server's answer about one product on this computer.
    ''' </summary>
    Private Class InstallationStatus
        Public Level As clsNDLicensing_Enums.NDProductLevel = clsNDLicensing_Enums.NDProductLevel.Invalid
        Public FailString As String = ""
        Public MaxProcessors As Integer = 0
        Public EvaluationStart As Date = #1/1/1900#
        Public EvaluationDaysRemaining As Integer = 0
        Public EffectiveEndDate As Date = #1/1/1900#
    End Class

    ' ND mode only keeps the in-house user's visits out of the failed prospect log; it changes no
    ' level.
    Private m_InNDMode As Boolean
    Private m_WebServiceHelper As New clsNDLicensing_WebServiceHelper()
    Private m_Registration As clsNDLicensing_Registration = Nothing
    Private m_CustomerProductList As List(Of NDProductListElement) = Nothing
    Private m_StatusCache As New Dictionary(Of Integer, InstallationStatus)
    Private m_Lock As New Object
#End Region

#Region "Constructor"
    Public Sub New(ByVal inNDMode As Boolean)
        m_InNDMode = inNDMode
    End Sub
#End Region

#Region "Product Level"
    ''' <summary>
    ''' The licence level of productID on this computer. buildDate is the date this build was
    ''' made, sent for the maintenance check (a date before 1901 means this program's file date).
    ''' failString receives why a product is not licensed; maxProcessors the processor limit of a
    ''' Level3 licence.
    ''' </summary>
    Public Function GetProductActivationLevel(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal buildDate As Date, ByVal productVersion As String, ByRef failString As String, ByRef maxProcessors As Integer) As clsNDLicensing_Enums.NDProductLevel
        Dim status As InstallationStatus = StatusOf(productID, buildDate, productVersion)
        failString = status.FailString
        maxProcessors = status.MaxProcessors
        Return status.Level
    End Function

    Public Function GetMajorVersion(ByVal productVersion As String) As Integer
        If productVersion = "" Then Return Versioning_MajorVersion()
        Dim major As Integer = 0
        Integer.TryParse(Split(productVersion, ".")(0), major)
        Return major
    End Function

    ''' <summary>
    ''' End date of the product's licence, or noneDate when no licence is held.
    ''' </summary>
    Public Function GetProductEffectiveEndDate(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal noneDate As Date, ByVal productVersion As String) As Date
        Dim status As InstallationStatus = StatusOf(productID, NO_DATE, productVersion)
        If status.Level >= clsNDLicensing_Enums.NDProductLevel.Evaluation Then Return status.EffectiveEndDate
        Return noneDate
    End Function

    ''' <summary>
    ''' Names of this program's products licensed on this computer, or Nothing when none is.
    ''' loadFailed is set when the server did not confirm a held licence (errorMessage says why).
    ''' The products listed are those of productID's program: Infinity, its deployment and the
    ''' accelerator.
    ''' </summary>
    Public Function GetComputerProductNameList(ByRef loadFailed As Boolean, ByRef errorMessage As String, ByVal productID As clsNDLicensing_Enums.RalmeLio) As List(Of String)
        Dim names As New List(Of String)
        loadFailed = False
        For Each product As clsNDLicensing_Enums.RalmeLio In [Enum].GetValues(GetType(clsNDLicensing_Enums.RalmeLio))
            If HeldInstallations(product).Count > 0 Then
                Dim status As InstallationStatus = StatusOf(product, NO_DATE, "")
                If status.Level >= clsNDLicensing_Enums.NDProductLevel.Evaluation Then
                    names.Add(product.ToString() & " (" & status.Level.ToString() & ")")
                Else
                    loadFailed = True
                    errorMessage = status.FailString
                End If
            End If
        Next
        If names.Count = 0 Then Return Nothing
        Return names
    End Function
#End Region

#Region "Evaluation"
    Public Function EvaluationDaysRemaining(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String) As Integer
        Dim status As InstallationStatus = StatusOf(productID, NO_DATE, productVersion)
        If status.Level = clsNDLicensing_Enums.NDProductLevel.Evaluation Then Return status.EvaluationDaysRemaining
        Return 0
    End Function

    ''' <summary>
    ''' Start of the product's evaluation, or 1/1/1900 when none was started. refresh asks the
    ''' server again.
    ''' </summary>
    Public Function GetEvaluationStartTime(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String, ByVal refresh As Boolean) As Date
        If refresh Then ForgetStatus()
        Dim status As InstallationStatus = StatusOf(productID, NO_DATE, productVersion)
        If status.Level = clsNDLicensing_Enums.NDProductLevel.Evaluation OrElse status.Level = clsNDLicensing_Enums.NDProductLevel.EvaluationExpired Then
            Return status.EvaluationStart
        End If
        Return NO_DATE
    End Function

    ''' <summary>
    ''' True once the server has accepted an evaluation request from this computer.
    ''' </summary>
    Public Function HaveRequestedEvaluation(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String) As Boolean
        Return (GetSetting(PROGRAM_NAME, SECTION_LICENSING, "Evaluation Requested " & CInt(productID), "") = "1")
    End Function

    ''' <summary>
    ''' Sends the registration details with an evaluation request; the server e-mails the access
    ''' code. errorMessage says why a request failed.
    ''' </summary>
    Public Function RequestEvaluation(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String, ByRef errorMessage As String) As Boolean
        Try
            Dim registration As clsNDLicensing_Registration = GetRegistrationInformation(False)
            Dim document As New Xml.XmlDocument()
            Dim information As Xml.XmlElement = document.CreateElement("RegistrationInformation")
            For Each field As KeyValuePair(Of String, String) In RegistrationFields(registration)
                information.AppendChild(document.CreateElement(field.Key)).InnerText = field.Value
            Next

            Dim result As WelbeRa.RequestEvaluationRC = CallWelbeRa(Function(client) client.RequestEvaluation(WELBERA_SERVER_PASSWORD, information, CType(productID, WelbeRa.RalmeLio), VersionText(productVersion), MachineSerialNumber(), MachineBitDepth()))
            If result <> WelbeRa.RequestEvaluationRC.Success Then
                errorMessage = "The licence server answered " & result.ToString() & "."
                Return False
            End If
            SaveSetting(PROGRAM_NAME, SECTION_LICENSING, "Evaluation Requested " & CInt(productID), "1")
            Return True
        Catch ex As Exception
            errorMessage = ex.GetBaseException().Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An access code is valid when it equals expectedAccessCode, or, with requireConfirmedLogin,
    ''' when it is the password the licence server confirmed for the registered e-mail address.
    ''' </summary>
    Public Function IsValidEvaluationAccessCode(ByVal accessCode As String, ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String, ByVal expectedAccessCode As String, ByVal requireConfirmedLogin As Boolean, ByRef errorMessage As String) As Boolean
        If accessCode = "" Then Return False
        If expectedAccessCode <> "" Then Return (accessCode = expectedAccessCode)
        If requireConfirmedLogin Then
            Return HaveConfirmedEmailAddress() AndAlso accessCode = GetRegistrationInformation(False).ServerPassword
        End If
        Return False
    End Function

    ''' <summary>
    ''' Forgets the evaluation request made from this computer.
    ''' </summary>
    Public Function ClearEvaluation(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String) As Boolean
        Try
            SaveSetting(PROGRAM_NAME, SECTION_LICENSING, "Evaluation Requested " & CInt(productID), "0")
            ForgetStatus()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Registration"
    ''' <summary>
    ''' The registration details; reload reads them again from the settings.
    ''' </summary>
    Public Function GetRegistrationInformation(ByVal reload As Boolean) As clsNDLicensing_Registration
        If reload OrElse m_Registration Is Nothing Then
            Dim registration As New clsNDLicensing_Registration
            registration.FirstName = ReadRegistration("FirstName")
            registration.LastName = ReadRegistration("LastName")
            registration.Company = ReadRegistration("Company")
            registration.Email = ReadRegistration("Email")
            registration.Telephone = ReadRegistration("Telephone")
            registration.Country = ReadRegistration("Country")
            registration.Allow_Emails = (ReadRegistration("AllowEmails") = "1")
            registration.ServerPassword = ReadRegistration("ServerPassword")
            m_Registration = registration
        End If
        Return m_Registration
    End Function

    ''' <summary>
    ''' Stores the registration details. A changed e-mail address is no longer a confirmed login.
    ''' </summary>
    Public Function SetRegistrationInformation(ByVal registration As clsNDLicensing_Registration, ByRef errorMessage As String) As Boolean
        Try
            If String.Compare(ReadRegistration("Email"), registration.Email, True) <> 0 Then
                SaveSetting(PROGRAM_NAME, SECTION_REGISTRATION, "PasswordConfirmed", "0")
                m_CustomerProductList = Nothing
            End If
            For Each field As KeyValuePair(Of String, String) In RegistrationFields(registration)
                SaveSetting(PROGRAM_NAME, SECTION_REGISTRATION, field.Key, field.Value)
            Next
            SaveSetting(PROGRAM_NAME, SECTION_REGISTRATION, "ServerPassword", registration.ServerPassword)
            m_Registration = registration
            Return True
        Catch ex As Exception
            errorMessage = ex.GetBaseException().Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With requireConfirmedLogin, whether the licence server has confirmed the registered
    ''' e-mail address and password; otherwise whether name and e-mail address are registered.
    ''' </summary>
    Public Function HaveRegistrationInformation(ByVal requireConfirmedLogin As Boolean) As Boolean
        If requireConfirmedLogin Then Return HaveConfirmedEmailAddress()
        Dim registration As clsNDLicensing_Registration = GetRegistrationInformation(False)
        Return (registration.Email <> "" AndAlso registration.FirstName <> "" AndAlso registration.LastName <> "")
    End Function

    Public Function HaveConfirmedEmailAddress() As Boolean
        Return (GetRegistrationInformation(False).Email <> "" AndAlso ReadRegistration("PasswordConfirmed") = "1")
    End Function

    Public Function SetEmailAddress(ByVal email As String, ByRef errorMessage As String) As Boolean
        Dim registration As clsNDLicensing_Registration = GetRegistrationInformation(False)
        registration.Email = email
        Return SetRegistrationInformation(registration, errorMessage)
    End Function

    ''' <summary>
    ''' Stores the e-mail address and password and has the licence server confirm them by listing
    ''' the customer's licences. When the customer holds no purchased activation of productID but an
    ''' evaluation licence of it, that evaluation is claimed for this computer.
    ''' </summary>
    Public Function SetLoginInformation(ByVal email As String, ByVal password As String, ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String, ByRef errorMessage As String) As Boolean
        Dim registration As clsNDLicensing_Registration = GetRegistrationInformation(False)
        registration.Email = email
        registration.ServerPassword = password
        If Not SetRegistrationInformation(registration, errorMessage) Then Return False

        Dim productList As List(Of NDProductListElement) = FetchCustomerProductList(errorMessage)
        If productList Is Nothing Then Return False
        SaveSetting(PROGRAM_NAME, SECTION_REGISTRATION, "PasswordConfirmed", "1")
        m_CustomerProductList = productList

        If Not HaveProductActivationAvailable(productID, productVersion, False, False) Then
            For Each licence As NDProductListElement In productList
                If licence.ProductID = CInt(productID) AndAlso licence.IsEvaluation AndAlso Not licence.HeldLocally() Then
                    ClaimLicenseIDForProduct(licence, errorMessage)
                    Exit For
                End If
            Next
        End If
        Return True
    End Function

    Public Function RequestPasswordEmail() As Boolean
        Try
            Dim email As String = GetRegistrationInformation(False).Email
            Return (CallWelbeRa(Function(client) client.RequestPasswordEmail(WELBERA_SERVER_PASSWORD, email)) = WelbeRa.RequestPasswordRC.Success)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reports how far an unlicensed user got in the registration dialog. Not sent in ND mode.
    ''' </summary>
    Public Function LogFailedProspect(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal prospectState As WelbeRa.FailedProspectStateFlags, ByVal productVersion As String, ByRef errorMessage As String) As Boolean
        If m_InNDMode Then Return True
        Try
            Dim email As String = GetRegistrationInformation(False).Email
            Return (CallWelbeRa(Function(client) client.LogFailedProspect(WELBERA_SERVER_PASSWORD, prospectState, CType(productID, WelbeRa.RalmeLio), VersionText(productVersion), MachineSerialNumber(), MachineBitDepth(), email)) = WelbeRa.LogFailedProspectRC.Success)
        Catch ex As Exception
            errorMessage = ex.GetBaseException().Message
            Return False
        End Try
    End Function

    Public Sub ClearRegistrationFromRegistry()
        Try
            DeleteSetting(PROGRAM_NAME, SECTION_REGISTRATION)
        Catch ex As Exception
            ' Nothing was stored.
        End Try
        m_Registration = Nothing
        m_CustomerProductList = Nothing
    End Sub

    Public Function ClearLicenseServerPasswordConfirmed() As Boolean
        Try
            SaveSetting(PROGRAM_NAME, SECTION_REGISTRATION, "PasswordConfirmed", "0")
            m_CustomerProductList = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Customer Licences"
    ''' <summary>
    ''' The customer's licences for the confirmed login; refresh asks the server again. failed is
    ''' set, and errorMessage says why, when no list is available.
    ''' </summary>
    Public Function GetCustomerProductList(ByRef failed As Boolean, ByRef errorMessage As String, ByVal refresh As Boolean) As List(Of NDProductListElement)
        failed = False
        If Not HaveConfirmedEmailAddress() Then
            failed = True
            errorMessage = "The licence server has not confirmed a login for this computer."
            Return Nothing
        End If
        If refresh OrElse m_CustomerProductList Is Nothing Then
            Dim productList As List(Of NDProductListElement) = FetchCustomerProductList(errorMessage)
            If productList Is Nothing Then
                failed = True
                Return Nothing
            End If
            m_CustomerProductList = productList
        End If
        Return m_CustomerProductList
    End Function

    ''' <summary>
    ''' Whether the customer holds an unclaimed purchased activation of productID (with
    ''' countHeldLocally, one claimed by this computer counts as well).
    ''' </summary>
    Public Function HaveProductActivationAvailable(ByVal productID As clsNDLicensing_Enums.RalmeLio, ByVal productVersion As String, ByVal refresh As Boolean, ByVal countHeldLocally As Boolean) As Boolean
        Dim failed As Boolean = False
        Dim productList As List(Of NDProductListElement) = GetCustomerProductList(failed, "", refresh)
        If productList Is Nothing Then Return False
        For Each licence As NDProductListElement In productList
            If licence.ProductID = CInt(productID) AndAlso Not licence.IsEvaluation AndAlso
               (licence.ActivationsAvailable > 0 OrElse (countHeldLocally AndAlso licence.HeldLocally())) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Asks the licence server to activate one installation of the licence on this computer.
    ''' </summary>
    Public Function ClaimLicenseIDForProduct(ByVal licence As NDProductListElement, ByRef message As String) As Boolean
        Try
            Dim service As XmlActivationService = m_WebServiceHelper.CreateXmlActivationServiceObject()
            If service Is Nothing Then
                message = "Proxy authentication was cancelled."
                Return False
            End If
            Dim registration As clsNDLicensing_Registration = GetRegistrationInformation(False)
            Dim request As New XElement("ActivateInstallation",
                                        New XElement("ProductID", licence.ProductID),
                                        New XElement("LicenseID", licence.LicenseID),
                                        New XElement("Email", registration.Email),
                                        New XElement("Password", registration.ServerPassword),
                                        New XElement("InstallationName", MachineSerialNumber()))
            Dim response As XElement = XElement.Parse(service.ActivateInstallation(request.ToString()))
            Dim installationID As String = NDProductListElement.ValueOf(response, "InstallationID")
            If Not ServerAccepted(response, message) Then Return False
            If installationID = "" Then
                message = "The licence server returned no installation."
                Return False
            End If

            Dim held As List(Of String()) = HeldInstallations(licence.ProductID)
            held.Add(New String() {licence.LicenseID, installationID})
            StoreHeldInstallations(licence.ProductID, held)
            licence.m_ActivationsHeldLocally += 1
            licence.ActivationsAvailable -= 1
            ForgetStatus()
            Return True
        Catch ex As Exception
            message = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the licence server to release the last installation of the licence held here. It is
    ''' forgotten locally only once the server has released it.
    ''' </summary>
    Public Function ReleaseLicenseIDForProduct(ByVal licence As NDProductListElement, ByRef message As String) As Boolean
        Try
            Dim held As List(Of String()) = HeldInstallations(licence.ProductID)
            Dim index As Integer = held.FindLastIndex(Function(entry) entry(0) = licence.LicenseID)
            If index < 0 Then
                message = "No activation of this licence is held on this computer."
                Return False
            End If
            Dim service As XmlActivationService = m_WebServiceHelper.CreateXmlActivationServiceObject()
            If service Is Nothing Then
                message = "Proxy authentication was cancelled."
                Return False
            End If
            Dim request As New XElement("DeactivateInstallation",
                                        New XElement("ProductID", licence.ProductID),
                                        New XElement("LicenseID", licence.LicenseID),
                                        New XElement("InstallationID", held(index)(1)))
            If Not ServerAccepted(XElement.Parse(service.DeactivateInstallation(request.ToString())), message) Then Return False

            held.RemoveAt(index)
            StoreHeldInstallations(licence.ProductID, held)
            licence.m_ActivationsHeldLocally -= 1
            licence.ActivationsAvailable += 1
            ForgetStatus()
            Return True
        Catch ex As Exception
            message = ex.Message
            Return False
        End Try
    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' The server's answer about productID, asked once per session unless forgotten. With no
    ''' installation held the product is Unset without asking.
    ''' </summary>
    Private Function StatusOf(ByVal productID As Integer, ByVal buildDate As Date, ByVal productVersion As String) As InstallationStatus
        SyncLock m_Lock
            If m_StatusCache.ContainsKey(productID) Then Return m_StatusCache(productID)
        End SyncLock

        Dim status As New InstallationStatus
        Try
            Dim held As List(Of String()) = HeldInstallations(productID)
            If held.Count = 0 Then
                status.Level = clsNDLicensing_Enums.NDProductLevel.Unset
                status.FailString = "No licence for this product is held on this computer."
            Else
                Dim service As XmlLicenseService = m_WebServiceHelper.CreateXmlLicenseServiceObject()
                If service Is Nothing Then
                    status.Level = clsNDLicensing_Enums.NDProductLevel.ServerNotAvailable
                    status.FailString = "Proxy authentication was cancelled."
                Else
                    If buildDate < #1/1/1901# Then buildDate = IO.File.GetLastWriteTime(GetType(clsNDLicensing).Assembly.Location)
                    Dim request As New XElement("CheckInstallationStatus",
                                                New XElement("ProductID", productID),
                                                New XElement("ProductVersion", VersionText(productVersion)),
                                                New XElement("BuildDate", buildDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)),
                                                New XElement("LicenseID", held(0)(0)),
                                                New XElement("InstallationID", held(0)(1)))
                    Dim response As XElement = XElement.Parse(service.CheckInstallationStatus(request.ToString()))
                    If ServerAccepted(response, status.FailString) Then
                        Dim levelText As String = NDProductListElement.ValueOf(response, "ProductLevel")
                        Dim level As Integer
                        If Integer.TryParse(levelText, level) AndAlso [Enum].IsDefined(GetType(clsNDLicensing_Enums.NDProductLevel), level) Then
                            status.Level = CType(level, clsNDLicensing_Enums.NDProductLevel)
                        Else
                            status.FailString = "The licence server answered an unknown level """ & levelText & """."
                        End If
                        status.MaxProcessors = CInt(Val(NDProductListElement.ValueOf(response, "MaxProcessors")))
                        status.EvaluationDaysRemaining = CInt(Val(NDProductListElement.ValueOf(response, "EvaluationDaysRemaining")))
                        Date.TryParse(NDProductListElement.ValueOf(response, "EvaluationStart"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, status.EvaluationStart)
                        Date.TryParse(NDProductListElement.ValueOf(response, "EffectiveEndDate"), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, status.EffectiveEndDate)
                    End If
                End If
            End If
        Catch ex As Net.WebException
            status.Level = clsNDLicensing_Enums.NDProductLevel.ServerNotAvailable
            status.FailString = ex.Message
        Catch ex As Exception
            status.Level = clsNDLicensing_Enums.NDProductLevel.Invalid
            status.FailString = ex.Message
        End Try

        SyncLock m_Lock
            m_StatusCache(productID) = status
        End SyncLock
        Return status
    End Function

    Private Sub ForgetStatus()
        SyncLock m_Lock
            m_StatusCache.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' True when the licence server's answer reports success; otherwise message gets its error.
    ''' </summary>
    Private Function ServerAccepted(ByVal response As XElement, ByRef message As String) As Boolean
        Dim resultCode As String = NDProductListElement.ValueOf(response, "ResultCode")
        If resultCode <> "" AndAlso CInt(Val(resultCode)) = RESULT_SUCCESS Then Return True
        message = NDProductListElement.ValueOf(response, "ErrorMessage")
        If message = "" Then message = "The licence server refused the request."
        Return False
    End Function

    ''' <summary>
    ''' Installations claimed from the server for productID, as {licence ID, installation ID}.
    ''' </summary>
    Private Function HeldInstallations(ByVal productID As Integer) As List(Of String())
        Dim held As New List(Of String())
        For Each entry As String In Split(GetSetting(PROGRAM_NAME, SECTION_LICENSING, "Installations " & productID, ""), ";")
            Dim parts() As String = Split(entry, ":")
            If parts.Length = 2 AndAlso parts(1) <> "" Then held.Add(parts)
        Next
        Return held
    End Function

    Private Sub StoreHeldInstallations(ByVal productID As Integer, ByVal held As List(Of String()))
        SaveSetting(PROGRAM_NAME, SECTION_LICENSING, "Installations " & productID, String.Join(";", held.Select(Function(entry) entry(0) & ":" & entry(1))))
    End Sub

    ''' <summary>
    ''' The customer's licences from the WelbeRa service for the registered login, with the
    ''' activations held here; Nothing (and errorMessage) when the service gives none.
    ''' </summary>
    Private Function FetchCustomerProductList(ByRef errorMessage As String) As List(Of NDProductListElement)
        Try
            Dim registration As clsNDLicensing_Registration = GetRegistrationInformation(False)
            Dim result As Xml.XmlElement = CallWelbeRa(Function(client) client.GetCustomerLicenseList(WELBERA_SERVER_PASSWORD, registration.Email, registration.ServerPassword))
            If result Is Nothing Then
                errorMessage = "The licence server returned no licence list."
                Return Nothing
            End If

            Dim productList As New List(Of NDProductListElement)
            For Each licenceElement As XElement In XElement.Parse(result.OuterXml).Elements()
                Dim licence As New NDProductListElement(licenceElement)
                licence.m_ActivationsHeldLocally = HeldInstallations(licence.ProductID).Where(Function(entry) entry(0) = licence.LicenseID).Count()
                productList.Add(licence)
            Next
            Return productList
        Catch ex As Exception
            errorMessage = ex.GetBaseException().Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs one call on a WelbeRa client built from the application configuration.
    ''' </summary>
    Private Function CallWelbeRa(Of T)(ByVal serviceCall As Func(Of WelbeRa.WelbeRaSoapClient, T)) As T
        Dim client As New WelbeRa.WelbeRaSoapClient()
        Try
            Dim result As T = serviceCall(client)
            client.Close()
            Return result
        Catch
            client.Abort()
            Throw
        End Try
    End Function

    Private Function ReadRegistration(ByVal name As String) As String
        Return GetSetting(PROGRAM_NAME, SECTION_REGISTRATION, name, "")
    End Function

    Private Function RegistrationFields(ByVal registration As clsNDLicensing_Registration) As List(Of KeyValuePair(Of String, String))
        Return New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("FirstName", registration.FirstName),
            New KeyValuePair(Of String, String)("LastName", registration.LastName),
            New KeyValuePair(Of String, String)("Company", registration.Company),
            New KeyValuePair(Of String, String)("Email", registration.Email),
            New KeyValuePair(Of String, String)("Telephone", registration.Telephone),
            New KeyValuePair(Of String, String)("Country", registration.Country),
            New KeyValuePair(Of String, String)("AllowEmails", If(registration.Allow_Emails, "1", "0"))}
    End Function

    Private Function VersionText(ByVal productVersion As String) As String
        If productVersion = "" Then Return Application.ProductVersion
        Return productVersion
    End Function

    Private Function MachineSerialNumber() As String
        Return Environment.MachineName
    End Function

    Private Function MachineBitDepth() As Integer
        Return If(Environment.Is64BitOperatingSystem, 64, 32)
    End Function
#End Region

End Class
