' Client side of a SOAP service, made of three kinds of types. Unwrapped message-contract classes
' carry one Body member. Data-contract body classes hold each operation's fields in a fixed order.
' WelbeRaSoapClient sends those messages through a WCF channel. Each operation has an advanced
' overload that takes a request message and passes it straight to the channel, and a convenience
' overload that takes plain arguments, builds the request and its body, calls the first through
' the WelbeRaSoap interface, then unwraps the result. The Async convenience overloads build the
' same request but return the task of the whole response message, leaving unwrapping to the
' caller.
Namespace WelbeRa
    
    ''' <summary>
    ''' Body of the password-email request. DataContract with member Order fixes the element order
    ''' on the wire: serverPassword first, then emailAddress. Because both members set
    ''' EmitDefaultValue to false, a field left as Nothing is omitted from the message entirely
    ''' rather than sent as a nil element, so the service sees it as absent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class RequestPasswordEmailRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public serverPassword As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public emailAddress As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Used when a body is built in one step. The convenience overloads in WelbeRaSoapClient
        ''' instead use the parameterless constructor and assign each field afterwards, which
        ''' produces the same message.
        ''' </summary>
        Public Sub New(ByVal serverPassword As String, ByVal emailAddress As String)
            MyBase.New
            Me.serverPassword = serverPassword
            Me.emailAddress = emailAddress
        End Sub
    End Class
    
    ''' <summary>
    ''' Response message for the password-email operation. IsWrapped set to false means no extra
    ''' operation wrapper element is added, so the SOAP body holds the Body member directly as the
    ''' single element named by its MessageBodyMember attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class RequestPasswordEmailResponse

        ''' <summary>
        ''' The Name and Namespace here must match the element the service sends back. Only then is
        ''' Body filled when the reply is read, and RequestPasswordEmail reads its result through
        ''' Body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="RequestPasswordEmailResponse", [Namespace]:="http://gallavan.com/WelbeRa/", Order:=0)>  _
        Public Body As RequestPasswordEmailResponseBody

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal Body As RequestPasswordEmailResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Carries the password-email result. RequestPasswordEmailResult has no EmitDefaultValue
    ''' setting, so it is always written, including when it holds the default value of
    ''' RequestPasswordRC.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
    Public Class RequestPasswordEmailResponseBody

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public RequestPasswordEmailResult As RequestPasswordRC

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal RequestPasswordEmailResult As RequestPasswordRC)
            MyBase.New
            Me.RequestPasswordEmailResult = RequestPasswordEmailResult
        End Sub
    End Class

    ''' <summary>
    ''' Request message for the support-email operation. Because it is unwrapped, the body element
    ''' itself is named SendSupportEmail after the operation, and SendSupportEmailRequestBody
    ''' supplies its children.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class SendSupportEmailRequest

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendSupportEmail", [Namespace]:="http://gallavan.com/WelbeRa/", Order:=0)>  _
        Public Body As SendSupportEmailRequestBody

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal Body As SendSupportEmailRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Fields of a support-email request, serialized in Order 0 through 6. errorMessage appears
    ''' both here and in SendSupportEmailResponseBody, which is why the synchronous SendSupportEmail
    ''' treats it as an in/out argument: the caller's value goes out in this body and is replaced
    ''' from the response.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
    Public Class SendSupportEmailRequestBody

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public serverPassword As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public fromEmailAddress As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public toEmailAddress As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
        Public subject As String

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
        Public body As String

        ''' <summary>
        ''' When this array is Nothing the element is left out of the request. An empty array is not
        ''' the default value, so it is still written, as an element with no children.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=5)>  _
        Public fileAttachmentArray() As FileAttachment

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
        Public errorMessage As String

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Arguments map one to one onto the seven members. Any left as Nothing are dropped from
        ''' the message because every member sets EmitDefaultValue to false.
        ''' </summary>
        Public Sub New(ByVal serverPassword As String, ByVal fromEmailAddress As String, ByVal toEmailAddress As String, ByVal subject As String, ByVal body As String, ByVal fileAttachmentArray() As FileAttachment, ByVal errorMessage As String)
            MyBase.New
            Me.serverPassword = serverPassword
            Me.fromEmailAddress = fromEmailAddress
            Me.toEmailAddress = toEmailAddress
            Me.subject = subject
            Me.body = body
            Me.fileAttachmentArray = fileAttachmentArray
            Me.errorMessage = errorMessage
        End Sub
    End Class

    ''' <summary>
    ''' Response message for the support-email operation. The single body element is named
    ''' SendSupportEmailResponse and holds a SendSupportEmailResponseBody.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class SendSupportEmailResponse

        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendSupportEmailResponse", [Namespace]:="http://gallavan.com/WelbeRa/", Order:=0)>  _
        Public Body As SendSupportEmailResponseBody

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal Body As SendSupportEmailResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Returns a result code together with an optional error text. The result is always serialized,
    ''' while errorMessage is omitted when Nothing, so a reply without it reads back as Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
    Public Class SendSupportEmailResponseBody

        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public SendSupportEmailResult As SendSupportEmailRC

        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public errorMessage As String

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal SendSupportEmailResult As SendSupportEmailRC, ByVal errorMessage As String)
            MyBase.New
            Me.SendSupportEmailResult = SendSupportEmailResult
            Me.errorMessage = errorMessage
        End Sub
    End Class

    ''' <summary>
    ''' Proxy for the WelbeRaSoap contract. ClientBase creates the underlying channel on first use
    ''' of Channel, and every operation here goes through it. After a communication failure a WCF
    ''' channel becomes faulted and later calls on the same instance fail, so a faulted client has
    ''' to be aborted and a new one created.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class WelbeRaSoapClient
        Inherits System.ServiceModel.ClientBase(Of WelbeRa.WelbeRaSoap)
        Implements WelbeRa.WelbeRaSoap

        ''' <summary>
        ''' Uses the endpoint configured in the application configuration for this contract.
        ''' ClientBase throws if no endpoint for the contract is configured, or if more than one is.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Picks the configured endpoint with this name, taking both binding and address from
        ''' configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Takes the binding from the named configured endpoint but sends to this address instead
        ''' of the configured one.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration file: binding and address come entirely from the caller.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Advanced overload that forwards a ready-made request message to the channel unchanged.
        ''' It is the implementation of the interface member, and the convenience overload below
        ''' reaches it through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerLicenseList(ByVal request As GetCustomerLicenseListRequest) As GetCustomerLicenseListResponse Implements WelbeRaSoap.GetCustomerLicenseList
            Return MyBase.Channel.GetCustomerLicenseList(request)
        End Function

        ''' <summary>
        ''' Wraps the three arguments into a request body and sends it. It then returns only the
        ''' result element of the response body, leaving the caller to read the XML. The cast to
        ''' WelbeRaSoap selects the interface implementation that takes the message object, rather
        ''' than this overload.
        ''' </summary>
        Public Function GetCustomerLicenseList(ByVal serverPassword As String, ByVal customerEmail As String, ByVal customerPassword As String) As System.Xml.XmlElement
            Dim inValue As GetCustomerLicenseListRequest = New GetCustomerLicenseListRequest()
            inValue.Body = New GetCustomerLicenseListRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.customerEmail = customerEmail
            inValue.Body.customerPassword = customerPassword
            Dim retVal As GetCustomerLicenseListResponse = CType(Me, WelbeRa.WelbeRaSoap).GetCustomerLicenseList(inValue)
            Return retVal.Body.GetCustomerLicenseListResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerLicenseListAsync(ByVal request As GetCustomerLicenseListRequest) As System.Threading.Tasks.Task(Of GetCustomerLicenseListResponse) Implements WelbeRaSoap.GetCustomerLicenseListAsync
            Return MyBase.Channel.GetCustomerLicenseListAsync(request)
        End Function

        ''' <summary>
        ''' Builds the same request as the synchronous overload but returns the task for the full
        ''' response. After awaiting it, the caller reads Body.GetCustomerLicenseListResult itself.
        ''' </summary>
        Public Function GetCustomerLicenseListAsync(ByVal serverPassword As String, ByVal customerEmail As String, ByVal customerPassword As String) As System.Threading.Tasks.Task(Of GetCustomerLicenseListResponse)
            Dim inValue As GetCustomerLicenseListRequest = New GetCustomerLicenseListRequest()
            inValue.Body = New GetCustomerLicenseListRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.customerEmail = customerEmail
            inValue.Body.customerPassword = customerPassword
            Return CType(Me, WelbeRa.WelbeRaSoap).GetCustomerLicenseListAsync(inValue)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerRecord(ByVal request As GetCustomerRecordRequest) As GetCustomerRecordResponse Implements WelbeRaSoap.GetCustomerRecord
            Return MyBase.Channel.GetCustomerRecord(request)
        End Function

        ''' <summary>
        ''' Sends serverPassword and email in one request body and returns the XmlElement found in
        ''' the response body's result member.
        ''' </summary>
        Public Function GetCustomerRecord(ByVal serverPassword As String, ByVal email As String) As System.Xml.XmlElement
            Dim inValue As GetCustomerRecordRequest = New GetCustomerRecordRequest()
            inValue.Body = New GetCustomerRecordRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.email = email
            Dim retVal As GetCustomerRecordResponse = CType(Me, WelbeRa.WelbeRaSoap).GetCustomerRecord(inValue)
            Return retVal.Body.GetCustomerRecordResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetCustomerRecordAsync(ByVal request As GetCustomerRecordRequest) As System.Threading.Tasks.Task(Of GetCustomerRecordResponse) Implements WelbeRaSoap.GetCustomerRecordAsync
            Return MyBase.Channel.GetCustomerRecordAsync(request)
        End Function

        ''' <summary>
        ''' Async form of GetCustomerRecord. The task yields the whole response message, so the
        ''' record element is at Body.GetCustomerRecordResult.
        ''' </summary>
        Public Function GetCustomerRecordAsync(ByVal serverPassword As String, ByVal email As String) As System.Threading.Tasks.Task(Of GetCustomerRecordResponse)
            Dim inValue As GetCustomerRecordRequest = New GetCustomerRecordRequest()
            inValue.Body = New GetCustomerRecordRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.email = email
            Return CType(Me, WelbeRa.WelbeRaSoap).GetCustomerRecordAsync(inValue)
        End Function

        ''' <summary>
        ''' This operation takes no arguments and returns a plain Date, so it has no request or
        ''' response message classes. The value comes straight back from the channel.
        ''' </summary>
        Public Function GetServerTime() As Date Implements WelbeRaSoap.GetServerTime
            Return MyBase.Channel.GetServerTime
        End Function

        ''' <summary>
        ''' Task form of GetServerTime. The Date is the task's result directly, with no Body to
        ''' unwrap.
        ''' </summary>
        Public Function GetServerTimeAsync() As System.Threading.Tasks.Task(Of Date) Implements WelbeRaSoap.GetServerTimeAsync
            Return MyBase.Channel.GetServerTimeAsync
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogFailedProspect(ByVal request As LogFailedProspectRequest) As LogFailedProspectResponse Implements WelbeRaSoap.LogFailedProspect
            Return MyBase.Channel.LogFailedProspect(request)
        End Function

        ''' <summary>
        ''' Copies all seven arguments into a LogFailedProspectRequestBody field by field, including
        ''' prospectState as given, and returns the result code from the response body. Adding an
        ''' argument to the operation means updating this overload and its Async twin in the same
        ''' way.
        ''' </summary>
        Public Function LogFailedProspect(ByVal serverPassword As String, ByVal prospectState As FailedProspectStateFlags, ByVal productID As RalmeLio, ByVal productVersion As String, ByVal machineSerialNumber As String, ByVal machineBitDepth As Integer, ByVal emailAddress As String) As LogFailedProspectRC
            Dim inValue As LogFailedProspectRequest = New LogFailedProspectRequest()
            inValue.Body = New LogFailedProspectRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.prospectState = prospectState
            inValue.Body.productID = productID
            inValue.Body.productVersion = productVersion
            inValue.Body.machineSerialNumber = machineSerialNumber
            inValue.Body.machineBitDepth = machineBitDepth
            inValue.Body.emailAddress = emailAddress
            Dim retVal As LogFailedProspectResponse = CType(Me, WelbeRa.WelbeRaSoap).LogFailedProspect(inValue)
            Return retVal.Body.LogFailedProspectResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogFailedProspectAsync(ByVal request As LogFailedProspectRequest) As System.Threading.Tasks.Task(Of LogFailedProspectResponse) Implements WelbeRaSoap.LogFailedProspectAsync
            Return MyBase.Channel.LogFailedProspectAsync(request)
        End Function

        ''' <summary>
        ''' Async form of LogFailedProspect. The result code is read from
        ''' Body.LogFailedProspectResult of the task's response once it completes.
        ''' </summary>
        Public Function LogFailedProspectAsync(ByVal serverPassword As String, ByVal prospectState As FailedProspectStateFlags, ByVal productID As RalmeLio, ByVal productVersion As String, ByVal machineSerialNumber As String, ByVal machineBitDepth As Integer, ByVal emailAddress As String) As System.Threading.Tasks.Task(Of LogFailedProspectResponse)
            Dim inValue As LogFailedProspectRequest = New LogFailedProspectRequest()
            inValue.Body = New LogFailedProspectRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.prospectState = prospectState
            inValue.Body.productID = productID
            inValue.Body.productVersion = productVersion
            inValue.Body.machineSerialNumber = machineSerialNumber
            inValue.Body.machineBitDepth = machineBitDepth
            inValue.Body.emailAddress = emailAddress
            Return CType(Me, WelbeRa.WelbeRaSoap).LogFailedProspectAsync(inValue)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RequestEvaluation(ByVal request As RequestEvaluationRequest) As RequestEvaluationResponse Implements WelbeRaSoap.RequestEvaluation
            Return MyBase.Channel.RequestEvaluation(request)
        End Function

        ''' <summary>
        ''' The registration XmlElement is placed in the request body as given, alongside the
        ''' product and machine fields, and the evaluation result code is unwrapped from the
        ''' response body.
        ''' </summary>
        Public Function RequestEvaluation(ByVal serverPassword As String, ByVal registrationInformationXML As System.Xml.XmlElement, ByVal productID As RalmeLio, ByVal productVersion As String, ByVal machineSerialNumber As String, ByVal machineBitDepth As Integer) As RequestEvaluationRC
            Dim inValue As RequestEvaluationRequest = New RequestEvaluationRequest()
            inValue.Body = New RequestEvaluationRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.registrationInformationXML = registrationInformationXML
            inValue.Body.productID = productID
            inValue.Body.productVersion = productVersion
            inValue.Body.machineSerialNumber = machineSerialNumber
            inValue.Body.machineBitDepth = machineBitDepth
            Dim retVal As RequestEvaluationResponse = CType(Me, WelbeRa.WelbeRaSoap).RequestEvaluation(inValue)
            Return retVal.Body.RequestEvaluationResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RequestEvaluationAsync(ByVal request As RequestEvaluationRequest) As System.Threading.Tasks.Task(Of RequestEvaluationResponse) Implements WelbeRaSoap.RequestEvaluationAsync
            Return MyBase.Channel.RequestEvaluationAsync(request)
        End Function

        ''' <summary>
        ''' Async form of RequestEvaluation. It fills the same six body fields and returns the task
        ''' of the full response.
        ''' </summary>
        Public Function RequestEvaluationAsync(ByVal serverPassword As String, ByVal registrationInformationXML As System.Xml.XmlElement, ByVal productID As RalmeLio, ByVal productVersion As String, ByVal machineSerialNumber As String, ByVal machineBitDepth As Integer) As System.Threading.Tasks.Task(Of RequestEvaluationResponse)
            Dim inValue As RequestEvaluationRequest = New RequestEvaluationRequest()
            inValue.Body = New RequestEvaluationRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.registrationInformationXML = registrationInformationXML
            inValue.Body.productID = productID
            inValue.Body.productVersion = productVersion
            inValue.Body.machineSerialNumber = machineSerialNumber
            inValue.Body.machineBitDepth = machineBitDepth
            Return CType(Me, WelbeRa.WelbeRaSoap).RequestEvaluationAsync(inValue)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RequestPasswordEmail(ByVal request As RequestPasswordEmailRequest) As RequestPasswordEmailResponse Implements WelbeRaSoap.RequestPasswordEmail
            Return MyBase.Channel.RequestPasswordEmail(request)
        End Function

        ''' <summary>
        ''' Builds a RequestPasswordEmailRequestBody from the two strings and returns
        ''' Body.RequestPasswordEmailResult from the reply.
        ''' </summary>
        Public Function RequestPasswordEmail(ByVal serverPassword As String, ByVal emailAddress As String) As RequestPasswordRC
            Dim inValue As RequestPasswordEmailRequest = New RequestPasswordEmailRequest()
            inValue.Body = New RequestPasswordEmailRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.emailAddress = emailAddress
            Dim retVal As RequestPasswordEmailResponse = CType(Me, WelbeRa.WelbeRaSoap).RequestPasswordEmail(inValue)
            Return retVal.Body.RequestPasswordEmailResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RequestPasswordEmailAsync(ByVal request As RequestPasswordEmailRequest) As System.Threading.Tasks.Task(Of RequestPasswordEmailResponse) Implements WelbeRaSoap.RequestPasswordEmailAsync
            Return MyBase.Channel.RequestPasswordEmailAsync(request)
        End Function

        ''' <summary>
        ''' Async form of RequestPasswordEmail. The caller awaits the task and unwraps
        ''' Body.RequestPasswordEmailResult itself.
        ''' </summary>
        Public Function RequestPasswordEmailAsync(ByVal serverPassword As String, ByVal emailAddress As String) As System.Threading.Tasks.Task(Of RequestPasswordEmailResponse)
            Dim inValue As RequestPasswordEmailRequest = New RequestPasswordEmailRequest()
            inValue.Body = New RequestPasswordEmailRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.emailAddress = emailAddress
            Return CType(Me, WelbeRa.WelbeRaSoap).RequestPasswordEmailAsync(inValue)
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SendSupportEmail(ByVal request As SendSupportEmailRequest) As SendSupportEmailResponse Implements WelbeRaSoap.SendSupportEmail
            Return MyBase.Channel.SendSupportEmail(request)
        End Function

        ''' <summary>
        ''' errorMessage is passed ByRef and does double duty. Its incoming value is sent in the
        ''' request body, then overwritten with the response body's errorMessage. For example, a
        ''' caller passing "prior" ends with the server's text, or with Nothing if the reply omitted
        ''' the field. If the call throws, the assignment after it never runs and the caller's
        ''' variable keeps the value it passed in.
        ''' </summary>
        Public Function SendSupportEmail(ByVal serverPassword As String, ByVal fromEmailAddress As String, ByVal toEmailAddress As String, ByVal subject As String, ByVal body As String, ByVal fileAttachmentArray() As FileAttachment, ByRef errorMessage As String) As SendSupportEmailRC
            Dim inValue As SendSupportEmailRequest = New SendSupportEmailRequest()
            inValue.Body = New SendSupportEmailRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.fromEmailAddress = fromEmailAddress
            inValue.Body.toEmailAddress = toEmailAddress
            inValue.Body.subject = subject
            inValue.Body.body = body
            inValue.Body.fileAttachmentArray = fileAttachmentArray
            inValue.Body.errorMessage = errorMessage
            Dim retVal As SendSupportEmailResponse = CType(Me, WelbeRa.WelbeRaSoap).SendSupportEmail(inValue)
            ' Copies back before returning so the caller sees the error text together with the
            ' result code.
            errorMessage = retVal.Body.errorMessage
            Return retVal.Body.SendSupportEmailResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SendSupportEmailAsync(ByVal request As SendSupportEmailRequest) As System.Threading.Tasks.Task(Of SendSupportEmailResponse) Implements WelbeRaSoap.SendSupportEmailAsync
            Return MyBase.Channel.SendSupportEmailAsync(request)
        End Function

        ''' <summary>
        ''' A task cannot write back to a ByRef argument, so errorMessage is only sent here. The
        ''' server's error text comes back in the awaited response as Body.errorMessage next to
        ''' Body.SendSupportEmailResult.
        ''' </summary>
        Public Function SendSupportEmailAsync(ByVal serverPassword As String, ByVal fromEmailAddress As String, ByVal toEmailAddress As String, ByVal subject As String, ByVal body As String, ByVal fileAttachmentArray() As FileAttachment, ByVal errorMessage As String) As System.Threading.Tasks.Task(Of SendSupportEmailResponse)
            Dim inValue As SendSupportEmailRequest = New SendSupportEmailRequest()
            inValue.Body = New SendSupportEmailRequestBody()
            inValue.Body.serverPassword = serverPassword
            inValue.Body.fromEmailAddress = fromEmailAddress
            inValue.Body.toEmailAddress = toEmailAddress
            inValue.Body.subject = subject
            inValue.Body.body = body
            inValue.Body.fileAttachmentArray = fileAttachmentArray
            inValue.Body.errorMessage = errorMessage
            Return CType(Me, WelbeRa.WelbeRaSoap).SendSupportEmailAsync(inValue)
        End Function
    End Class
End Namespace
