' Defines the shapes of the messages exchanged with a WCF service: a file attachment data
' contract, plus request and response message contracts for listing a customer's licenses,
' fetching a customer record, logging a failed prospect, requesting an evaluation and requesting a
' password email. Every message class is unwrapped, so its single Body member becomes the body
' element directly, under the name given in its MessageBodyMember attribute. Each Body class's
' DataMember Order values fix the sequence of its child elements on the wire. A caller fills a
' Body, places it in the matching Request, and reads the outcome from the Response's Body.
' License-list and record results arrive as raw XmlElement trees that the caller must interpret
' itself.
Option Strict On
Option Explicit On


Namespace WelbeRa
	
	''' <summary>
	''' Carries a byte payload with its media type and name. It is both a data contract (element
	''' name "FileAttachment") and binary-serializable, and it raises PropertyChanged whenever a
	''' property is given a different reference, so bindings can observe it.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
	 System.SerializableAttribute(),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.Runtime.Serialization.DataContractAttribute(Name:="FileAttachment", [Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class FileAttachment
		Inherits Object
		Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
		
		''' <summary>
		''' Holds XML members that this contract does not declare, so they survive a
		''' deserialize-then-serialize round trip. NonSerialized keeps this field out of
		''' formatter-based serialization; only the data contract serializer fills it.
		''' </summary>
		<System.NonSerializedAttribute()>  _
		Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
		
		''' <summary>
		''' OptionalField lets formatter-based deserialization accept a stream that lacks this
		''' field, leaving it Nothing instead of failing; the same holds for the two string fields
		''' below.
		''' </summary>
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private DataField() As Byte
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private MediaTypeField As String
		
		<System.Runtime.Serialization.OptionalFieldAttribute()>  _
		Private NameField As String
		
		Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
		
		Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
			Get
				Return Me.extensionDataField
			End Get
			Set
				Me.extensionDataField = value
			End Set
		End Property
		
		''' <summary>
		''' With EmitDefaultValue false, a Nothing array is left out of the XML entirely rather than
		''' written as a nil element.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
		Public Property Data() As Byte()
			Get
				Return Me.DataField
			End Get
			Set
				' The comparison is by reference, not by content. Assigning the same array
				' instance raises nothing, while a new array holding identical bytes replaces the
				' field and raises PropertyChanged. Changing bytes inside the current array never
				' raises the event.
				If (Object.ReferenceEquals(Me.DataField, value) <> true) Then
					Me.DataField = value
					Me.RaisePropertyChanged("Data")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
		Public Property MediaType() As String
			Get
				Return Me.MediaTypeField
			End Get
			Set
				' The same reference test applies to strings, so an equal string that is a
				' distinct instance still counts as a change and raises the event.
				If (Object.ReferenceEquals(Me.MediaTypeField, value) <> true) Then
					Me.MediaTypeField = value
					Me.RaisePropertyChanged("MediaType")
				End If
			End Set
		End Property
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false)>  _
		Public Property Name() As String
			Get
				Return Me.NameField
			End Get
			Set
				If (Object.ReferenceEquals(Me.NameField, value) <> true) Then
					Me.NameField = value
					Me.RaisePropertyChanged("Name")
				End If
			End Set
		End Property
		
		''' <summary>
		''' RaiseEvent with no subscribers does nothing, so the setters can call this
		''' unconditionally. Being Protected, it also lets subclasses notify about their own
		''' properties.
		''' </summary>
		Protected Sub RaisePropertyChanged(ByVal propertyName As String)
			RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
		End Sub
	End Class
	
	''' <summary>
	''' IsWrapped false means no operation wrapper element is added: Body is written directly as the
	''' "GetCustomerLicenseList" element.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class GetCustomerLicenseListRequest
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="GetCustomerLicenseList", Order:=0)>  _
		Public Body As WelbeRa.GetCustomerLicenseListRequestBody
		
		''' <summary>
		''' The parameterless constructor lets the serializer create the instance before it fills
		''' Body; the second constructor is a shortcut for callers.
		''' </summary>
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.GetCustomerLicenseListRequestBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	''' <summary>
	''' Credentials and the customer login are written in Order 0 to 2, that is serverPassword,
	''' customerEmail, customerPassword. Any string left Nothing is omitted rather than sent empty.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class GetCustomerLicenseListRequestBody
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
		Public serverPassword As String
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
		Public customerEmail As String
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
		Public customerPassword As String
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal serverPassword As String, ByVal customerEmail As String, ByVal customerPassword As String)
			MyBase.New
			Me.serverPassword = serverPassword
			Me.customerEmail = customerEmail
			Me.customerPassword = customerPassword
		End Sub
	End Class
	
	''' <summary>
	''' Incoming counterpart: the response body element is read into Body.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class GetCustomerLicenseListResponse
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="GetCustomerLicenseListResponse", Order:=0)>  _
		Public Body As WelbeRa.GetCustomerLicenseListResponseBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.GetCustomerLicenseListResponseBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class GetCustomerLicenseListResponseBody
		
		''' <summary>
		''' The result is kept as an untyped XmlElement, so no schema check happens here. If the
		''' element is absent, the field stays Nothing.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
		Public GetCustomerLicenseListResult As System.Xml.XmlElement
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal GetCustomerLicenseListResult As System.Xml.XmlElement)
			MyBase.New
			Me.GetCustomerLicenseListResult = GetCustomerLicenseListResult
		End Sub
	End Class
	
	''' <summary>
	''' Unwrapped request whose Body becomes the "GetCustomerRecord" element.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class GetCustomerRecordRequest
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="GetCustomerRecord", Order:=0)>  _
		Public Body As WelbeRa.GetCustomerRecordRequestBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.GetCustomerRecordRequestBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	''' <summary>
	''' Two members in fixed order, serverPassword then email; a Nothing value is omitted from the
	''' message.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class GetCustomerRecordRequestBody
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
		Public serverPassword As String
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
		Public email As String
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal serverPassword As String, ByVal email As String)
			MyBase.New
			Me.serverPassword = serverPassword
			Me.email = email
		End Sub
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class GetCustomerRecordResponse
		
		''' <summary>
		''' Response for the record lookup; its result is also raw XML.
		''' </summary>
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="GetCustomerRecordResponse", Order:=0)>  _
		Public Body As WelbeRa.GetCustomerRecordResponseBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.GetCustomerRecordResponseBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class GetCustomerRecordResponseBody
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
		Public GetCustomerRecordResult As System.Xml.XmlElement
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal GetCustomerRecordResult As System.Xml.XmlElement)
			MyBase.New
			Me.GetCustomerRecordResult = GetCustomerRecordResult
		End Sub
	End Class
	
	''' <summary>
	''' Unwrapped request whose Body becomes the "LogFailedProspect" element.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class LogFailedProspectRequest
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="LogFailedProspect", Order:=0)>  _
		Public Body As WelbeRa.LogFailedProspectRequestBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.LogFailedProspectRequestBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	''' <summary>
	''' Seven members, written in the Order 0 to 6 shown. The strings use EmitDefaultValue false and
	''' vanish when Nothing, but prospectState, productID and machineBitDepth have no such setting,
	''' so they are always written. For example, a machineBitDepth of 0 is still sent as 0.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class LogFailedProspectRequestBody
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
		Public serverPassword As String
		
		<System.Runtime.Serialization.DataMemberAttribute(Order:=1)>  _
		Public prospectState As WelbeRa.FailedProspectStateFlags
		
		<System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
		Public productID As WelbeRa.RalmeLio
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
		Public productVersion As String
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
		Public machineSerialNumber As String
		
		<System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
		Public machineBitDepth As Integer
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
		Public emailAddress As String
		
		Public Sub New()
			MyBase.New
		End Sub
		
		''' <summary>
		''' Parameters follow the same sequence as the DataMember Order values, which makes
		''' positional calls line up with the wire order.
		''' </summary>
		Public Sub New(ByVal serverPassword As String, ByVal prospectState As WelbeRa.FailedProspectStateFlags, ByVal productID As WelbeRa.RalmeLio, ByVal productVersion As String, ByVal machineSerialNumber As String, ByVal machineBitDepth As Integer, ByVal emailAddress As String)
			MyBase.New
			Me.serverPassword = serverPassword
			Me.prospectState = prospectState
			Me.productID = productID
			Me.productVersion = productVersion
			Me.machineSerialNumber = machineSerialNumber
			Me.machineBitDepth = machineBitDepth
			Me.emailAddress = emailAddress
		End Sub
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class LogFailedProspectResponse
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="LogFailedProspectResponse", Order:=0)>  _
		Public Body As WelbeRa.LogFailedProspectResponseBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.LogFailedProspectResponseBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class LogFailedProspectResponseBody
		
		''' <summary>
		''' The result is a value field with EmitDefaultValue left at its default, so it is always
		''' present in the response, even when it holds the type's default value.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
		Public LogFailedProspectResult As WelbeRa.LogFailedProspectRC
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal LogFailedProspectResult As WelbeRa.LogFailedProspectRC)
			MyBase.New
			Me.LogFailedProspectResult = LogFailedProspectResult
		End Sub
	End Class
	
	''' <summary>
	''' Unwrapped request whose Body becomes the "RequestEvaluation" element.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class RequestEvaluationRequest
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="RequestEvaluation", Order:=0)>  _
		Public Body As WelbeRa.RequestEvaluationRequestBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.RequestEvaluationRequestBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	''' <summary>
	''' The registration details travel as a caller-built XmlElement subtree embedded as-is at Order
	''' 1; the product and machine fields follow, in the same pattern as the failed-prospect body.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class RequestEvaluationRequestBody
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
		Public serverPassword As String
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
		Public registrationInformationXML As System.Xml.XmlElement
		
		<System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
		Public productID As WelbeRa.RalmeLio
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=3)>  _
		Public productVersion As String
		
		<System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=4)>  _
		Public machineSerialNumber As String
		
		<System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
		Public machineBitDepth As Integer
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal serverPassword As String, ByVal registrationInformationXML As System.Xml.XmlElement, ByVal productID As WelbeRa.RalmeLio, ByVal productVersion As String, ByVal machineSerialNumber As String, ByVal machineBitDepth As Integer)
			MyBase.New
			Me.serverPassword = serverPassword
			Me.registrationInformationXML = registrationInformationXML
			Me.productID = productID
			Me.productVersion = productVersion
			Me.machineSerialNumber = machineSerialNumber
			Me.machineBitDepth = machineBitDepth
		End Sub
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class RequestEvaluationResponse
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="RequestEvaluationResponse", Order:=0)>  _
		Public Body As WelbeRa.RequestEvaluationResponseBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.RequestEvaluationResponseBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
	 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://gallavan.com/WelbeRa/")>  _
	Public Class RequestEvaluationResponseBody
		
		''' <summary>
		''' As with the failed-prospect result, this value field is always serialized.
		''' </summary>
		<System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
		Public RequestEvaluationResult As WelbeRa.RequestEvaluationRC
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal RequestEvaluationResult As WelbeRa.RequestEvaluationRC)
			MyBase.New
			Me.RequestEvaluationResult = RequestEvaluationResult
		End Sub
	End Class
	
	''' <summary>
	''' Unwrapped request whose Body becomes the "RequestPasswordEmail" element.
	''' </summary>
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
	 System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
	Public Class RequestPasswordEmailRequest
		
		<System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://gallavan.com/WelbeRa/", Name:="RequestPasswordEmail", Order:=0)>  _
		Public Body As WelbeRa.RequestPasswordEmailRequestBody
		
		Public Sub New()
			MyBase.New
		End Sub
		
		Public Sub New(ByVal Body As WelbeRa.RequestPasswordEmailRequestBody)
			MyBase.New
			Me.Body = Body
		End Sub
	End Class
	
End Namespace
