' Declares the contracts a client uses to call a SOAP service: a product identifier enumeration,
' an enumeration whose members cover every combination of six state bits, four return-code
' enumerations, and the operation interface. Each enumeration carries a DataContract name and XML
' namespace, and each member is serialized by its member name, so those names form the wire
' contract. Each operation except the server time call takes one request message object and
' returns one response message object. Each operation is also declared in a Task-returning form.
' Option Explicit requires every variable to be declared before use.
Option Explicit On

Imports System.Runtime.Serialization

Namespace WelbeRa
    
    ''' <summary>
    ''' The DataContract Name fixes the serialized type name, so renaming the VB enum does not
    ''' change what the service sees. Renaming any member does change it, because an EnumMember with
    ''' no Value is written as its own member name.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="RalmeLio", [Namespace]:="http://gallavan.com/WelbeRa/"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Enum RalmeLio
        
        ''' <summary>
        ''' Zero is the default of any enum variable, so a RalmeLio that is never assigned reads as
        ''' Unset and is sent as Unset.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unset = 0
        
        ''' <summary>
        ''' Values 1 through 10 still need members of their own. The data contract serializer
        ''' rejects an enum value that has no member, so deleting one of these would make that
        ''' number impossible to send.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_1 = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_2 = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_3 = 3
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_4 = 4
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_5 = 5
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_6 = 6
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_7 = 7
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_8 = 8
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_9 = 9
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Unused_10 = 10
        
        ''' <summary>
        ''' Every member has an explicit value, so reordering members in source keeps each number
        ''' fixed. This matters for code that stores or compares the numeric value, even though the
        ''' wire carries the name.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        NeuroSolutions = 11
        
        ''' <summary>
        ''' Members whose names begin with Legacy_ are ordinary members here. They serialize and
        ''' compare exactly like the rest.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_NeuroSolutionsForExcel = 12
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CustomSolutionWizard = 13
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        TradingSolutions = 14
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        SourceCodeLicense = 15
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_GeneticServer = 16
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_GeneticLibrary = 17
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_InteractiveBook = 18
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_SafitDataPreprocessor = 19
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        NeuroSolutionsForMATLAB = 20
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_GoldSupportPlan = 21
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_PlatinumSupportPlan = 22
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        TS_ExternalIndicatorsSDK = 23
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        TS_AutomationSDK = 24
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_TS_BowfortFuzzyCandlesticks = 25
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        TS_JurikIndicators = 26
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Legacy_FinancialDataCalculatorBundle = 27
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Trader68 = 28
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        OptiGenLibrary_CPlusPlus = 29
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        OptiGenLibrary_DotNET = 30
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        OptiGenLibrary_COM = 31
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Trader68_VirtualHosting = 32
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Accelerator = 33
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        TS_WavSD = 34
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Infinity = 35
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Infinity_Deployment = 36
        
        ''' <summary>
        ''' MaximumProductID is an ordinary member with value 37, the highest declared. A number
        ''' above 37 has no member, so it cannot be serialized unless a new member is added.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        MaximumProductID = 37
    End Enum
    
    ''' <summary>
    ''' The named states sit at powers of two (1, 2, 4, 8, 16, 32), and every value from 0 to 63 has
    ''' a member. The enum has no Flags attribute, so the serializer accepts only values that are
    ''' declared members. That is why each bit combination needs its own member.
    ''' </summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="FailedProspectStateFlags", [Namespace]:="http://gallavan.com/WelbeRa/"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Enum FailedProspectStateFlags
        
        ''' <summary>
        ''' None is zero: no state bits are set. It is also the default of an unassigned variable of
        ''' this type.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        None = 0
        
        ''' <summary>
        ''' Launched is bit 0. Combined with ViewedRegistrationForm it gives 1 Or 2 = 3, which
        ''' serializes as member _3.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Launched = 1
        
        ''' <summary>
        ''' ViewedRegistrationForm is bit 1. Together with bit 0 it covers values 0 to 3.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ViewedRegistrationForm = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _3 = 3
        
        ''' <summary>
        ''' RequestedRegistration is bit 2. For example, Launched Or RequestedRegistration is 1 Or 4
        ''' = 5, which is sent as _5, and all three lower bits together give 7, sent as _7.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        RequestedRegistration = 4
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _5 = 5
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _6 = 6
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _7 = 7
        
        ''' <summary>
        ''' RegisteredSoftware is bit 3. Members _9 through _15 are this bit combined with the lower
        ''' three; for example, 8 Or 1 = 9.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        RegisteredSoftware = 8
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _9 = 9
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _10 = 10
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _11 = 11
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _12 = 12
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _13 = 13
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _14 = 14
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _15 = 15
        
        ''' <summary>
        ''' AccessedExternalContent is bit 4. Any combination of bits 0 through 4 falls between 0
        ''' and 31, and each such value has a member.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        AccessedExternalContent = 16
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _17 = 17
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _18 = 18
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _19 = 19
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _20 = 20
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _21 = 21
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _22 = 22
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _23 = 23
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _24 = 24
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _25 = 25
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _26 = 26
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _27 = 27
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _28 = 28
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _29 = 29
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _30 = 30
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _31 = 31
        
        ''' <summary>
        ''' AccessedProgramWithoutRegistration is bit 5, the highest. All six bits set gives
        ''' 1+2+4+8+16+32 = 63, the last member. A seventh state would need members 64 through 127
        ''' as well.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        AccessedProgramWithoutRegistration = 32
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _33 = 33
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _34 = 34
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _35 = 35
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _36 = 36
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _37 = 37
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _38 = 38
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _39 = 39
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _40 = 40
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _41 = 41
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _42 = 42
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _43 = 43
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _44 = 44
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _45 = 45
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _46 = 46
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _47 = 47
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _48 = 48
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _49 = 49
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _50 = 50
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _51 = 51
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _52 = 52
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _53 = 53
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _54 = 54
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _55 = 55
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _56 = 56
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _57 = 57
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _58 = 58
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _59 = 59
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _60 = 60
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _61 = 61
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _62 = 62
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        _63 = 63
    End Enum
    
    '''<summary>
    '''An enumeration of return codes.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="LogFailedProspectRC", [Namespace]:="http://gallavan.com/WelbeRa/"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Enum LogFailedProspectRC
        
        ''' <summary>
        ''' Success is zero, so an uninitialized variable of this type already reads as Success. A
        ''' default value therefore does not show that a call ran.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Success = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        InternalError = 1
        
        ''' <summary>
        ''' ServerPasswordIncorrect has value 2 here and in each of the other return-code
        ''' enumerations. The types are still distinct, so a value must be converted by number or by
        ''' name to move between them.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ServerPasswordIncorrect = 2
    End Enum
    
    '''<summary>
    '''An enumeration of return codes.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="RequestPasswordRC", [Namespace]:="http://gallavan.com/WelbeRa/"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Enum RequestPasswordRC
        
        ''' <summary>
        ''' Values 0 to 2 match the other return-code enumerations. Values 3 and 4 belong to this
        ''' enumeration alone.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Success = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        InternalError = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ServerPasswordIncorrect = 2
        
        ''' <summary>
        ''' UserNotFound appears only in this enumeration.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        UserNotFound = 3
        
        ''' <summary>
        ''' CouldNotIssueEmail is 4 here but 5 in RequestEvaluationRC and 3 in SendSupportEmailRC.
        ''' Converting between these types by number therefore lands on a different member;
        ''' converting by name keeps the meaning.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CouldNotIssueEmail = 4
    End Enum
    
    '''<summary>
    '''An enumeration of return codes.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="RequestEvaluationRC", [Namespace]:="http://gallavan.com/WelbeRa/"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Enum RequestEvaluationRC
        
        ''' <summary>
        ''' This enumeration shares 0 to 2 with the others. It then inserts two validation outcomes
        ''' before the email outcome.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Success = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        InternalError = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ServerPasswordIncorrect = 2
        
        ''' <summary>
        ''' ParametersInvalid and RegistrationInformationInvalid take 3 and 4. That moves
        ''' CouldNotIssueEmail to 5 in this enumeration.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ParametersInvalid = 3
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        RegistrationInformationInvalid = 4
        
        ''' <summary>
        ''' At value 5, this is the highest number used by any of the four return-code enumerations.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CouldNotIssueEmail = 5
    End Enum
    
    '''<summary>
    '''An enumeration of return codes.
    '''</summary>
    <System.Runtime.Serialization.DataContractAttribute(Name:="SendSupportEmailRC", [Namespace]:="http://gallavan.com/WelbeRa/"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    Public Enum SendSupportEmailRC
        
        ''' <summary>
        ''' Values 0 to 2 match the other return-code enumerations. CouldNotIssueEmail comes next at
        ''' 3, one lower than in RequestPasswordRC.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Success = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        InternalError = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ServerPasswordIncorrect = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CouldNotIssueEmail = 3
        
        ''' <summary>
        ''' ToAddressNotValid appears only in this enumeration, at value 4. In RequestPasswordRC the
        ''' number 4 means CouldNotIssueEmail instead.
        ''' </summary>
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ToAddressNotValid = 4
    End Enum
    
    ''' <summary>
    ''' ConfigurationName is the contract name a client endpoint entry in configuration refers to,
    ''' so changing it requires changing that entry. The Namespace here matches the one on the
    ''' enumerations above.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/", ConfigurationName:="WelbeRa.WelbeRaSoap")>  _
    Public Interface WelbeRaSoap
        
        ''' <summary>
        ''' Each operation is declared twice with the same Action: once synchronously and once
        ''' returning a Task. Both forms map to the same service operation and send the same
        ''' message, so a caller may use either.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/GetCustomerLicenseList", ReplyAction:="*")>  _
        Function GetCustomerLicenseList(ByVal request As WelbeRa.GetCustomerLicenseListRequest) As WelbeRa.GetCustomerLicenseListResponse
        
        ''' <summary>
        ''' The Task completes with the same response type the synchronous form returns, so awaiting
        ''' it gives the same result without blocking the calling thread for the call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/GetCustomerLicenseList", ReplyAction:="*")>  _
        Function GetCustomerLicenseListAsync(ByVal request As WelbeRa.GetCustomerLicenseListRequest) As System.Threading.Tasks.Task(Of WelbeRa.GetCustomerLicenseListResponse)
        
        ''' <summary>
        ''' Like most operations here, it takes one request message object and returns one response
        ''' message object. The server time call differs: it takes no argument and returns a Date
        ''' directly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/GetCustomerRecord", ReplyAction:="*")>  _
        Function GetCustomerRecord(ByVal request As WelbeRa.GetCustomerRecordRequest) As WelbeRa.GetCustomerRecordResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/GetCustomerRecord", ReplyAction:="*")>  _
        Function GetCustomerRecordAsync(ByVal request As WelbeRa.GetCustomerRecordRequest) As System.Threading.Tasks.Task(Of WelbeRa.GetCustomerRecordResponse)
        
        '''<summary>
        '''Gets the current server time.
        '''</summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/GetServerTime", ReplyAction:="*")>  _
        Function GetServerTime() As Date
        
        '''<summary>
        '''Gets the current server time.
        '''</summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/GetServerTime", ReplyAction:="*")>  _
        Function GetServerTimeAsync() As System.Threading.Tasks.Task(Of Date)
        
        ''' <summary>
        ''' Its request and response types are wrapper messages, like the other operations except
        ''' the server time call. The shared Action ties this synchronous form and the Task form to
        ''' one service operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/LogFailedProspect", ReplyAction:="*")>  _
        Function LogFailedProspect(ByVal request As WelbeRa.LogFailedProspectRequest) As WelbeRa.LogFailedProspectResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/LogFailedProspect", ReplyAction:="*")>  _
        Function LogFailedProspectAsync(ByVal request As WelbeRa.LogFailedProspectRequest) As System.Threading.Tasks.Task(Of WelbeRa.LogFailedProspectResponse)
        
        ''' <summary>
        ''' The synchronous and Task forms must keep identical Action strings. If the strings
        ''' differed, the two forms would no longer map to the same operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/RequestEvaluation", ReplyAction:="*")>  _
        Function RequestEvaluation(ByVal request As WelbeRa.RequestEvaluationRequest) As WelbeRa.RequestEvaluationResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/RequestEvaluation", ReplyAction:="*")>  _
        Function RequestEvaluationAsync(ByVal request As WelbeRa.RequestEvaluationRequest) As System.Threading.Tasks.Task(Of WelbeRa.RequestEvaluationResponse)
        
        ''' <summary>
        ''' The Task-returning counterpart follows immediately and uses the same request and
        ''' response types.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/RequestPasswordEmail", ReplyAction:="*")>  _
        Function RequestPasswordEmail(ByVal request As WelbeRa.RequestPasswordEmailRequest) As WelbeRa.RequestPasswordEmailResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/RequestPasswordEmail", ReplyAction:="*")>  _
        Function RequestPasswordEmailAsync(ByVal request As WelbeRa.RequestPasswordEmailRequest) As System.Threading.Tasks.Task(Of WelbeRa.RequestPasswordEmailResponse)
        
        ''' <summary>
        ''' SendSupportEmail follows the same pattern: one request wrapper in, one response wrapper
        ''' out. Its Task-returning form is declared right after it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/SendSupportEmail", ReplyAction:="*")>  _
        Function SendSupportEmail(ByVal request As WelbeRa.SendSupportEmailRequest) As WelbeRa.SendSupportEmailResponse
        
        ''' <summary>
        ''' This is the last operation. Adding an operation means adding both a synchronous and a
        ''' Task-returning declaration that share one Action string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://gallavan.com/WelbeRa/SendSupportEmail", ReplyAction:="*")>  _
        Function SendSupportEmailAsync(ByVal request As WelbeRa.SendSupportEmailRequest) As System.Threading.Tasks.Task(Of WelbeRa.SendSupportEmailResponse)
    End Interface
    
End Namespace
