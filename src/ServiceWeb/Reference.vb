Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace ServiceWeb
    
    ''' <summary>
    ''' Request body for UpdateIp. DataContractSerializer writes its members in Order sequence under
    ''' the service namespace, and each field name becomes its element name, so renaming a field
    ''' changes the message. The debugger steps over these members, and IntelliSense hides the type
    ''' by default.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Public Class UpdateIpRequestBody
        
        ''' <summary>
        ''' Sent first. It is left out of the message entirely when Nothing, because
        ''' EmitDefaultValue is off.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public mail As String
        
        ''' <summary>
        ''' Sent second, after mail. It is also dropped when Nothing, while an empty string is still
        ''' written as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public key As String
        
        ''' <summary>
        ''' The UpdateIp client overloads create the body with this constructor and then assign mail
        ''' and key one at a time.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Sets both fields in wire order in one call. The typed client overloads in this namespace
        ''' do not use it.
        ''' </summary>
        Public Sub New(ByVal mail As String, ByVal key As String)
            MyBase.New
            Me.mail = mail
            Me.key = key
        End Sub
    End Class
    
    ''' <summary>
    ''' Has the same two fields as UpdateIpRequestBody, but it travels inside the SetUserIp element
    ''' under a different SOAP action. The enclosing element and the action, not the content, let
    ''' the service tell the two calls apart.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Public Class SetUserIpRequestBody
        
        ''' <summary>
        ''' First element of the SetUserIp body; omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public mail As String
        
        ''' <summary>
        ''' Second element, after mail; omitted when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public key As String
        
        ''' <summary>
        ''' The SetUserIp overloads create the body with this constructor before assigning its
        ''' fields.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal mail As String, ByVal key As String)
            MyBase.New
            Me.mail = mail
            Me.key = key
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries three elements in the order mail, Key, msg. Its second field is spelled Key with a
    ''' capital K. XML names are case-sensitive, so the element sent is Key, unlike key in every
    ''' other request body here.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Public Class SendAlarmRequestBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public mail As String
        
        ''' <summary>
        ''' The capital K is part of the wire name. Renaming the field to key would send a different
        ''' element from the one this contract declares.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public Key As String
        
        ''' <summary>
        ''' Last element, holding the alarm text. A msg of Nothing is not sent at all, while an
        ''' empty string goes out as an empty element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public msg As String
        
        ''' <summary>
        ''' The SendAlarm overloads create the body with this constructor and then fill all three
        ''' fields.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Takes the three fields in their wire order: mail, Key, msg.
        ''' </summary>
        Public Sub New(ByVal mail As String, ByVal Key As String, ByVal msg As String)
            MyBase.New
            Me.mail = mail
            Me.Key = Key
            Me.msg = msg
        End Sub
    End Class
    
    ''' <summary>
    ''' Contract the client implements. ConfigurationName is the contract name an endpoint in the
    ''' application configuration must carry before the configuration-based IpGetSoapClient
    ''' constructors can use it. Every operation is declared twice, blocking and Task-returning,
    ''' with one Action per pair, so both forms send the same message.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://service.example/", ConfigurationName:="ServiceWeb.IpGetSoap")>  _
    Public Interface IpGetSoap
        
        ''' <summary>
        ''' The Action value goes out as the SOAP action of the call, and the service uses it to
        ''' choose the operation. HelloWorld sends an empty body and expects a string result.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/HelloWorld", ReplyAction:="*")>  _
        Function HelloWorld(ByVal request As CalmeTec.ServiceWeb.HelloWorldRequest) As CalmeTec.ServiceWeb.HelloWorldResponse
        
        ''' <summary>
        ''' Shares the Action of HelloWorld, so the task runs the same exchange without blocking the
        ''' caller.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/HelloWorld", ReplyAction:="*")>  _
        Function HelloWorldAsync(ByVal request As CalmeTec.ServiceWeb.HelloWorldRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.HelloWorldResponse)
        
        ''' <summary>
        ''' The request carries mail, Key and msg, and the reply holds a single Boolean.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/SendAlarm", ReplyAction:="*")>  _
        Function SendAlarm(ByVal request As CalmeTec.ServiceWeb.SendAlarmRequest) As CalmeTec.ServiceWeb.SendAlarmResponse
        
        ''' <summary>
        ''' Task-returning pair of SendAlarm, declared with the same Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/SendAlarm", ReplyAction:="*")>  _
        Function SendAlarmAsync(ByVal request As CalmeTec.ServiceWeb.SendAlarmRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.SendAlarmResponse)
        
        ''' <summary>
        ''' The only operation here that sends a mac field and the only one whose reply is an
        ''' Integer.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/UpdateUserIp", ReplyAction:="*")>  _
        Function UpdateUserIp(ByVal request As CalmeTec.ServiceWeb.UpdateUserIpRequest) As CalmeTec.ServiceWeb.UpdateUserIpResponse
        
        ''' <summary>
        ''' Task-returning pair of UpdateUserIp, declared with the same Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/UpdateUserIp", ReplyAction:="*")>  _
        Function UpdateUserIpAsync(ByVal request As CalmeTec.ServiceWeb.UpdateUserIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.UpdateUserIpResponse)
        
        ''' <summary>
        ''' Sends mail and key and gets a Boolean back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/UpdateIp", ReplyAction:="*")>  _
        Function UpdateIp(ByVal request As CalmeTec.ServiceWeb.UpdateIpRequest) As CalmeTec.ServiceWeb.UpdateIpResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/UpdateIp", ReplyAction:="*")>  _
        Function UpdateIpAsync(ByVal request As CalmeTec.ServiceWeb.UpdateIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.UpdateIpResponse)
        
        ''' <summary>
        ''' Has the same request shape as UpdateIp, but its own Action routes it to a different
        ''' operation on the service.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/SetUserIp", ReplyAction:="*")>  _
        Function SetUserIp(ByVal request As CalmeTec.ServiceWeb.SetUserIpRequest) As CalmeTec.ServiceWeb.SetUserIpResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/SetUserIp", ReplyAction:="*")>  _
        Function SetUserIpAsync(ByVal request As CalmeTec.ServiceWeb.SetUserIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.SetUserIpResponse)
        
        ''' <summary>
        ''' Sends an empty body and gets a string back. It is the only operation besides HelloWorld
        ''' that takes no account details.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/IpActual", ReplyAction:="*")>  _
        Function IpActual(ByVal request As CalmeTec.ServiceWeb.IpActualRequest) As CalmeTec.ServiceWeb.IpActualResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/IpActual", ReplyAction:="*")>  _
        Function IpActualAsync(ByVal request As CalmeTec.ServiceWeb.IpActualRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.IpActualResponse)
        
        ''' <summary>
        ''' Sends mail and key and gets a string back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/GetIp", ReplyAction:="*")>  _
        Function GetIp(ByVal request As CalmeTec.ServiceWeb.GetIpRequest) As CalmeTec.ServiceWeb.GetIpResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://service.example/GetIp", ReplyAction:="*")>  _
        Function GetIpAsync(ByVal request As CalmeTec.ServiceWeb.GetIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.GetIpResponse)
    End Interface
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class HelloWorldRequest
        
        ''' <summary>
        ''' With IsWrapped off, the message contract adds no wrapper, so this member alone forms the
        ''' body element. Its Name and Namespace give that element: HelloWorld in the service
        ''' namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HelloWorld", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.HelloWorldRequestBody
        
        ''' <summary>
        ''' Body starts as Nothing. The typed HelloWorld overloads assign a fresh body before
        ''' sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Partial Public Class HelloWorldRequestBody
        
        ''' <summary>
        ''' Has no members, so the HelloWorld element goes out empty. Its DataContract sets no
        ''' namespace, but the element's name and namespace come from the MessageBodyMember on
        ''' HelloWorldRequest.Body.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class HelloWorldResponse
        
        ''' <summary>
        ''' The name and namespace here must match the reply's body element for the response body to
        ''' be read into this member.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="HelloWorldResponse", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.HelloWorldResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class HelloWorldResponseBody
        
        ''' <summary>
        ''' A reply without this element leaves the field as Nothing, and the string overload of
        ''' HelloWorld then returns Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public HelloWorldResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class SendAlarmRequest
        
        ''' <summary>
        ''' Outer SendAlarm element. Its three children come from SendAlarmRequestBody in that
        ''' type's Order sequence.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendAlarm", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.SendAlarmRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class SendAlarmResponse
        
        ''' <summary>
        ''' Reply body element read as SendAlarmResponse in the service namespace.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SendAlarmResponse", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.SendAlarmResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class SendAlarmResponseBody
        
        ''' <summary>
        ''' EmitDefaultValue is not overridden here. If the reply lacks the element, the field keeps
        ''' False, the same value as an explicit false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public SendAlarmResult As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class UpdateUserIpRequest
        
        ''' <summary>
        ''' Outer UpdateUserIp element, holding mail, key and mac in that order.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateUserIp", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.UpdateUserIpRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class UpdateUserIpRequestBody
        
        ''' <summary>
        ''' First of the three elements; left out when Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public mail As String
        
        ''' <summary>
        ''' Second element, between mail and mac.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public key As String
        
        ''' <summary>
        ''' Third and last element. When it is Nothing it is not written, so the service receives no
        ''' mac element at all.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public mac As String
        
        ''' <summary>
        ''' This body has only the parameterless constructor. The UpdateUserIp overloads set its
        ''' three fields after creating it.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class UpdateUserIpResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateUserIpResponse", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.UpdateUserIpResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class UpdateUserIpResponseBody
        
        ''' <summary>
        ''' The field keeps 0 when the reply leaves this element out, the same value as an explicit
        ''' zero.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public UpdateUserIpResult As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class UpdateIpRequest
        
        ''' <summary>
        ''' Outer UpdateIp element around the mail and key of UpdateIpRequestBody.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateIp", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.UpdateIpRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class UpdateIpResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdateIpResponse", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.UpdateIpResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class UpdateIpResponseBody
        
        ''' <summary>
        ''' A missing element leaves False, the same value as an explicit false.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public UpdateIpResult As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class SetUserIpRequest
        
        ''' <summary>
        ''' Outer SetUserIp element around mail and key.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetUserIp", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.SetUserIpRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class SetUserIpResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="SetUserIpResponse", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.SetUserIpResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class SetUserIpResponseBody
        
        ''' <summary>
        ''' A missing element leaves False here as well, so the two cases return the same value.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public SetUserIpResult As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class IpActualRequest
        
        ''' <summary>
        ''' Outer IpActual element. The body inside it has no fields.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="IpActual", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.IpActualRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute()>  _
    Partial Public Class IpActualRequestBody
        
        ''' <summary>
        ''' The contract has no members, so IpActual sends an empty element.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class IpActualResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="IpActualResponse", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.IpActualResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class IpActualResponseBody
        
        ''' <summary>
        ''' Stays Nothing when the reply omits the element, and IpActual() then returns Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public IpActualResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetIpRequest
        
        ''' <summary>
        ''' Outer GetIp element around the mail and key of GetIpRequestBody.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetIp", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.GetIpRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Partial Public Class GetIpResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetIpResponse", [Namespace]:="http://service.example/", Order:=0)>  _
        Public Body As CalmeTec.ServiceWeb.GetIpResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Partial Public Class GetIpResponseBody
        
        ''' <summary>
        ''' Stays Nothing when the reply omits the element, so GetIp(mail, key) can return Nothing.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetIpResult As String
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Request body for GetIp. The DataContract namespace must match the service's namespace, or
    ''' the server will not match the elements to its parameters.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://service.example/")>  _
    Public Class GetIpRequestBody
        
        ''' <summary>
        ''' Order fixes where this element sits in the serialized body: it comes before key. The
        ''' field has no Name override, so the field name is also the element name on the wire.
        ''' Changing either the order or the name changes the message the service receives.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public mail As String
        
        ''' <summary>
        ''' Must keep Order 1 so it stays after mail. Because EmitDefaultValue is off, a key of
        ''' Nothing is left out of the message entirely instead of being sent as an empty element.
        ''' The same applies to mail.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public key As String
        
        ''' <summary>
        ''' The GetIp overloads create the body with this constructor and then assign mail and key.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Fills the fields in the same order as their wire positions, mail then key.
        ''' </summary>
        Public Sub New(ByVal mail As String, ByVal key As String)
            MyBase.New
            Me.mail = mail
            Me.key = key
        End Sub
    End Class
    
    ''' <summary>
    ''' Each instance wraps one channel to the service, opened on first use. The typed overloads
    ''' throw on transport or SOAP faults; they never turn a failure into False or Nothing. Once the
    ''' channel is faulted, the instance cannot be reused and has to be aborted and replaced.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class IpGetSoapClient
        Inherits System.ServiceModel.ClientBase(Of CalmeTec.ServiceWeb.IpGetSoap)
        Implements CalmeTec.ServiceWeb.IpGetSoap
        
        ''' <summary>
        ''' Reads the endpoint from the application configuration. It throws if the configuration
        ''' has no endpoint for IpGetSoap, or has several and none is named.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Uses the endpoint element with this name from the configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the binding from the named configuration but sends to this address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Works like the string form, but takes a ready EndpointAddress, which can carry more than
        ''' a URI, such as an identity or headers.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client from code alone, so no configuration entry is needed.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Message-form overload that fulfils the interface. It is hidden from IntelliSense by
        ''' default. The plain overload below builds the request and calls this one through the
        ''' interface.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function HelloWorld(ByVal request As CalmeTec.ServiceWeb.HelloWorldRequest) As CalmeTec.ServiceWeb.HelloWorldResponse Implements CalmeTec.ServiceWeb.IpGetSoap.HelloWorld
            ' MyBase.Channel is the ClientBase channel for IpGetSoap. Each message-form method
            ' passes the caller's request to it unchanged and returns its reply as is.
            Return MyBase.Channel.HelloWorld(request)
        End Function
        
        ''' <summary>
        ''' Blocks until the reply arrives and returns only the result string.
        ''' </summary>
        Public Function HelloWorld() As String
            ' HelloWorld takes no arguments, so the request is built with an empty body and
            ' nothing else.
            Dim inValue As CalmeTec.ServiceWeb.HelloWorldRequest = New CalmeTec.ServiceWeb.HelloWorldRequest()
            inValue.Body = New CalmeTec.ServiceWeb.HelloWorldRequestBody()
            ' Casting Me to IpGetSoap calls the member that implements the interface, the
            ' message-form HelloWorld above, and through it the channel.
            Dim retVal As CalmeTec.ServiceWeb.HelloWorldResponse = CType(Me,CalmeTec.ServiceWeb.IpGetSoap).HelloWorld(inValue)
            ' Only the result string is kept; the rest of the response object is dropped.
            Return retVal.Body.HelloWorldResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function HelloWorldAsync(ByVal request As CalmeTec.ServiceWeb.HelloWorldRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.HelloWorldResponse) Implements CalmeTec.ServiceWeb.IpGetSoap.HelloWorldAsync
            ' The task comes straight from the channel and is not awaited here, so the caller
            ' decides when to await it.
            Return MyBase.Channel.HelloWorldAsync(request)
        End Function
        
        ''' <summary>
        ''' The async forms hand back the whole response, not the unwrapped result. After awaiting,
        ''' callers read Body.HelloWorldResult themselves.
        ''' </summary>
        Public Function HelloWorldAsync() As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.HelloWorldResponse)
            Dim inValue As CalmeTec.ServiceWeb.HelloWorldRequest = New CalmeTec.ServiceWeb.HelloWorldRequest()
            inValue.Body = New CalmeTec.ServiceWeb.HelloWorldRequestBody()
            ' Calls the message-form HelloWorldAsync through the interface and returns its task
            ' without awaiting it.
            Return CType(Me,CalmeTec.ServiceWeb.IpGetSoap).HelloWorldAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SendAlarm(ByVal request As CalmeTec.ServiceWeb.SendAlarmRequest) As CalmeTec.ServiceWeb.SendAlarmResponse Implements CalmeTec.ServiceWeb.IpGetSoap.SendAlarm
            Return MyBase.Channel.SendAlarm(request)
        End Function
        
        ''' <summary>
        ''' Blocks and returns the service's Boolean result as is.
        ''' </summary>
        Public Function SendAlarm(ByVal mail As String, ByVal Key As String, ByVal msg As String) As Boolean
            Dim inValue As CalmeTec.ServiceWeb.SendAlarmRequest = New CalmeTec.ServiceWeb.SendAlarmRequest()
            inValue.Body = New CalmeTec.ServiceWeb.SendAlarmRequestBody()
            ' The order of these assignments has no effect on the message. The Order values on
            ' SendAlarmRequestBody decide where each element goes.
            inValue.Body.mail = mail
            inValue.Body.Key = Key
            inValue.Body.msg = msg
            Dim retVal As CalmeTec.ServiceWeb.SendAlarmResponse = CType(Me,CalmeTec.ServiceWeb.IpGetSoap).SendAlarm(inValue)
            Return retVal.Body.SendAlarmResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SendAlarmAsync(ByVal request As CalmeTec.ServiceWeb.SendAlarmRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.SendAlarmResponse) Implements CalmeTec.ServiceWeb.IpGetSoap.SendAlarmAsync
            Return MyBase.Channel.SendAlarmAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the full response task. SendAlarmResult is in its Body.
        ''' </summary>
        Public Function SendAlarmAsync(ByVal mail As String, ByVal Key As String, ByVal msg As String) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.SendAlarmResponse)
            Dim inValue As CalmeTec.ServiceWeb.SendAlarmRequest = New CalmeTec.ServiceWeb.SendAlarmRequest()
            inValue.Body = New CalmeTec.ServiceWeb.SendAlarmRequestBody()
            inValue.Body.mail = mail
            inValue.Body.Key = Key
            inValue.Body.msg = msg
            ' Goes through the interface to the message-form SendAlarmAsync, which hands the
            ' request to the channel.
            Return CType(Me,CalmeTec.ServiceWeb.IpGetSoap).SendAlarmAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateUserIp(ByVal request As CalmeTec.ServiceWeb.UpdateUserIpRequest) As CalmeTec.ServiceWeb.UpdateUserIpResponse Implements CalmeTec.ServiceWeb.IpGetSoap.UpdateUserIp
            Return MyBase.Channel.UpdateUserIp(request)
        End Function
        
        ''' <summary>
        ''' Sends mac along with mail and key, and returns the service's integer result unchanged.
        ''' The shown code gives that number no meaning of its own.
        ''' </summary>
        Public Function UpdateUserIp(ByVal mail As String, ByVal key As String, ByVal mac As String) As Integer
            Dim inValue As CalmeTec.ServiceWeb.UpdateUserIpRequest = New CalmeTec.ServiceWeb.UpdateUserIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.UpdateUserIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            ' A mac of Nothing is simply not written. The other fields still go out, and the
            ' service receives the request without a mac element.
            inValue.Body.mac = mac
            Dim retVal As CalmeTec.ServiceWeb.UpdateUserIpResponse = CType(Me,CalmeTec.ServiceWeb.IpGetSoap).UpdateUserIp(inValue)
            Return retVal.Body.UpdateUserIpResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateUserIpAsync(ByVal request As CalmeTec.ServiceWeb.UpdateUserIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.UpdateUserIpResponse) Implements CalmeTec.ServiceWeb.IpGetSoap.UpdateUserIpAsync
            Return MyBase.Channel.UpdateUserIpAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the full response task. UpdateUserIpResult is in its Body.
        ''' </summary>
        Public Function UpdateUserIpAsync(ByVal mail As String, ByVal key As String, ByVal mac As String) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.UpdateUserIpResponse)
            Dim inValue As CalmeTec.ServiceWeb.UpdateUserIpRequest = New CalmeTec.ServiceWeb.UpdateUserIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.UpdateUserIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            inValue.Body.mac = mac
            Return CType(Me,CalmeTec.ServiceWeb.IpGetSoap).UpdateUserIpAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateIp(ByVal request As CalmeTec.ServiceWeb.UpdateIpRequest) As CalmeTec.ServiceWeb.UpdateIpResponse Implements CalmeTec.ServiceWeb.IpGetSoap.UpdateIp
            Return MyBase.Channel.UpdateIp(request)
        End Function
        
        ''' <summary>
        ''' This overload sets only mail and key, so no IP value is passed from this side.
        ''' </summary>
        Public Function UpdateIp(ByVal mail As String, ByVal key As String) As Boolean
            Dim inValue As CalmeTec.ServiceWeb.UpdateIpRequest = New CalmeTec.ServiceWeb.UpdateIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.UpdateIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            ' Sent under the UpdateIp action. The same two fields sent through SetUserIp would
            ' reach a different operation.
            Dim retVal As CalmeTec.ServiceWeb.UpdateIpResponse = CType(Me,CalmeTec.ServiceWeb.IpGetSoap).UpdateIp(inValue)
            Return retVal.Body.UpdateIpResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateIpAsync(ByVal request As CalmeTec.ServiceWeb.UpdateIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.UpdateIpResponse) Implements CalmeTec.ServiceWeb.IpGetSoap.UpdateIpAsync
            Return MyBase.Channel.UpdateIpAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the full response task. UpdateIpResult is in its Body.
        ''' </summary>
        Public Function UpdateIpAsync(ByVal mail As String, ByVal key As String) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.UpdateIpResponse)
            Dim inValue As CalmeTec.ServiceWeb.UpdateIpRequest = New CalmeTec.ServiceWeb.UpdateIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.UpdateIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            ' Returns the channel's task unawaited, built from the same two-field body as the
            ' blocking UpdateIp.
            Return CType(Me,CalmeTec.ServiceWeb.IpGetSoap).UpdateIpAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetUserIp(ByVal request As CalmeTec.ServiceWeb.SetUserIpRequest) As CalmeTec.ServiceWeb.SetUserIpResponse Implements CalmeTec.ServiceWeb.IpGetSoap.SetUserIp
            Return MyBase.Channel.SetUserIp(request)
        End Function
        
        ''' <summary>
        ''' Like UpdateIp, this sets only mail and key and returns the service's Boolean.
        ''' </summary>
        Public Function SetUserIp(ByVal mail As String, ByVal key As String) As Boolean
            Dim inValue As CalmeTec.ServiceWeb.SetUserIpRequest = New CalmeTec.ServiceWeb.SetUserIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.SetUserIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            Dim retVal As CalmeTec.ServiceWeb.SetUserIpResponse = CType(Me,CalmeTec.ServiceWeb.IpGetSoap).SetUserIp(inValue)
            ' Returns the Boolean exactly as deserialized, so a reply that omits the element
            ' yields False.
            Return retVal.Body.SetUserIpResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function SetUserIpAsync(ByVal request As CalmeTec.ServiceWeb.SetUserIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.SetUserIpResponse) Implements CalmeTec.ServiceWeb.IpGetSoap.SetUserIpAsync
            Return MyBase.Channel.SetUserIpAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the full response task. SetUserIpResult is in its Body.
        ''' </summary>
        Public Function SetUserIpAsync(ByVal mail As String, ByVal key As String) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.SetUserIpResponse)
            Dim inValue As CalmeTec.ServiceWeb.SetUserIpRequest = New CalmeTec.ServiceWeb.SetUserIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.SetUserIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            ' Same body as the blocking SetUserIp, returned as an unawaited task.
            Return CType(Me,CalmeTec.ServiceWeb.IpGetSoap).SetUserIpAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function IpActual(ByVal request As CalmeTec.ServiceWeb.IpActualRequest) As CalmeTec.ServiceWeb.IpActualResponse Implements CalmeTec.ServiceWeb.IpGetSoap.IpActual
            Return MyBase.Channel.IpActual(request)
        End Function
        
        ''' <summary>
        ''' Sends an empty body with no account details, and returns whatever string the service
        ''' replies with.
        ''' </summary>
        Public Function IpActual() As String
            ' IpActual takes no input, so only an empty body is set on the request.
            Dim inValue As CalmeTec.ServiceWeb.IpActualRequest = New CalmeTec.ServiceWeb.IpActualRequest()
            inValue.Body = New CalmeTec.ServiceWeb.IpActualRequestBody()
            Dim retVal As CalmeTec.ServiceWeb.IpActualResponse = CType(Me,CalmeTec.ServiceWeb.IpGetSoap).IpActual(inValue)
            Return retVal.Body.IpActualResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function IpActualAsync(ByVal request As CalmeTec.ServiceWeb.IpActualRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.IpActualResponse) Implements CalmeTec.ServiceWeb.IpGetSoap.IpActualAsync
            Return MyBase.Channel.IpActualAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the full response task. IpActualResult is in its Body.
        ''' </summary>
        Public Function IpActualAsync() As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.IpActualResponse)
            Dim inValue As CalmeTec.ServiceWeb.IpActualRequest = New CalmeTec.ServiceWeb.IpActualRequest()
            inValue.Body = New CalmeTec.ServiceWeb.IpActualRequestBody()
            ' Returns the channel's task without awaiting it.
            Return CType(Me,CalmeTec.ServiceWeb.IpGetSoap).IpActualAsync(inValue)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetIp(ByVal request As CalmeTec.ServiceWeb.GetIpRequest) As CalmeTec.ServiceWeb.GetIpResponse Implements CalmeTec.ServiceWeb.IpGetSoap.GetIp
            Return MyBase.Channel.GetIp(request)
        End Function
        
        ''' <summary>
        ''' Blocks and returns the string the service holds for the account given by mail and key.
        ''' </summary>
        Public Function GetIp(ByVal mail As String, ByVal key As String) As String
            ' A new body is built for every call, and nothing from earlier calls is kept on the
            ' client.
            Dim inValue As CalmeTec.ServiceWeb.GetIpRequest = New CalmeTec.ServiceWeb.GetIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.GetIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            ' Routed through the interface to the message-form GetIp and from there to the
            ' channel.
            Dim retVal As CalmeTec.ServiceWeb.GetIpResponse = CType(Me,CalmeTec.ServiceWeb.IpGetSoap).GetIp(inValue)
            Return retVal.Body.GetIpResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetIpAsync(ByVal request As CalmeTec.ServiceWeb.GetIpRequest) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.GetIpResponse) Implements CalmeTec.ServiceWeb.IpGetSoap.GetIpAsync
            Return MyBase.Channel.GetIpAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns the full response task. GetIpResult is in its Body.
        ''' </summary>
        Public Function GetIpAsync(ByVal mail As String, ByVal key As String) As System.Threading.Tasks.Task(Of CalmeTec.ServiceWeb.GetIpResponse)
            Dim inValue As CalmeTec.ServiceWeb.GetIpRequest = New CalmeTec.ServiceWeb.GetIpRequest()
            inValue.Body = New CalmeTec.ServiceWeb.GetIpRequestBody()
            inValue.Body.mail = mail
            inValue.Body.key = key
            ' Uses the same routing as GetIp but returns the task unawaited.
            Return CType(Me,CalmeTec.ServiceWeb.IpGetSoap).GetIpAsync(inValue)
        End Function
    End Class
End Namespace
