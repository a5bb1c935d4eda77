' Holds the client side of the SOAP service: data-contract classes for several request bodies, and
' a proxy class built on ClientBase that implements the IpGetSoap contract. Each contract method
' on the proxy hands its message straight to the WCF channel. A public convenience overload sits
' beside each one. It builds the request wrapper, fills its Body from plain arguments, calls the
' contract method through the interface and, for blocking calls, returns the single result field
' from the response Body. The Task overloads return the whole response wrapper instead, so callers
' unwrap Body themselves after awaiting.
Imports System.CodeDom.Compiler
Imports System.ServiceModel
Imports System.Runtime.Serialization


Namespace ServiceWeb
    
''' <summary>
''' Request body for the SendAlarm operation. The DataContract namespace must match the service's
''' XML namespace, because the serializer uses it when writing and reading elements. The field names
''' become the element names, since no DataMember Name is given.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.Serialization.DataContractAttribute(Namespace:="http://ipservice.example/")>  _
Public Class SendAlarmRequestBody
    
    ''' <summary>
    ''' EmitDefaultValue false means a Nothing value is left out of the XML rather than written as a
    ''' nil element. Order 0 puts this element first in the body.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public mail As String
    
    ''' <summary>
    ''' This field is capitalised Key, while the other request bodies use key. XML element names are
    ''' case-sensitive, so renaming this field changes the element the service receives.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
    Public Key As String
    
    ''' <summary>
    ''' Order 2 makes msg the last element. For example, a body with mail "a", Key "k" and msg
    ''' Nothing serialises as mail then Key, and msg is omitted entirely because of EmitDefaultValue
    ''' false.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
    Public msg As String
    
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Sets the three elements in one call. It does the same work as the field assignments the
    ''' client's SendAlarm overloads perform on a body made with the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal mail As String, ByVal Key As String, ByVal msg As String)
        MyBase.New
        Me.mail = mail
        Me.Key = Key
        Me.msg = msg
    End Sub
End Class

''' <summary>
''' Request body for UpdateIp. Its two elements, mail then key, follow the same Order and
''' EmitDefaultValue rules as the alarm body, so a Nothing key is dropped from the message rather
''' than sent empty.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.Serialization.DataContractAttribute(Namespace:="http://ipservice.example/")>  _
Public Class UpdateIpRequestBody
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public mail As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
    Public key As String
    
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
''' Request body for SetUserIp. Its shape matches UpdateIpRequestBody, but it is a separate type
''' because each operation's wrapper expects its own body class.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.Serialization.DataContractAttribute(Namespace:="http://ipservice.example/")>  _
Public Class SetUserIpRequestBody
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public mail As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
    Public key As String
    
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
''' Request body for GetIp, with the same two ordered, omit-if-Nothing elements as the other mail
''' and key bodies.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.Serialization.DataContractAttribute(Namespace:="http://ipservice.example/")>  _
Public Class GetIpRequestBody
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public mail As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
    Public key As String
    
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
''' Proxy for the service. ClientBase supplies the Channel used by every contract method and manages
''' opening and closing the connection. The endpoint address and binding come from whichever
''' constructor is used.
''' </summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
Public Class IpGetSoapClient
    Inherits System.ServiceModel.ClientBase(Of IxdaVan.ServiceWeb.IpGetSoap)
    Implements IxdaVan.ServiceWeb.IpGetSoap
    
    ''' <summary>
    ''' Takes the endpoint from the application configuration, so that configuration must hold an
    ''' endpoint whose contract is the ServiceWeb.IpGetSoap configuration name.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Picks the configured endpoint entry with this name. This is useful when the configuration
    ''' lists more than one endpoint for the contract.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub
    
    ''' <summary>
    ''' Uses the named configuration entry for the binding and behaviour, but replaces its address
    ''' with the given URI string.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Same as the overload above, but the address is passed as an EndpointAddress object rather
    ''' than a string.
    ''' </summary>
    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Bypasses configuration entirely: the caller supplies both the binding and the address in
    ''' code.
    ''' </summary>
    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub
    
    ''' <summary>
    ''' Contract implementation. It passes the wrapper unchanged to the channel, which serialises it
    ''' and waits for the reply. Every other contract method in this class works the same way.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function HelloWorld(ByVal request As IxdaVan.ServiceWeb.HelloWorldRequest) As IxdaVan.ServiceWeb.HelloWorldResponse Implements IxdaVan.ServiceWeb.IpGetSoap.HelloWorld
        Return MyBase.Channel.HelloWorld(request)
    End Function
    
    ''' <summary>
    ''' Blocking convenience form. HelloWorld takes no arguments, so it sends an empty body and
    ''' returns only HelloWorldResult from the reply. The call relies on the reply carrying a Body,
    ''' because reading the result from a missing Body raises NullReferenceException.
    ''' </summary>
    Public Function HelloWorld() As String
        Dim inValue As IxdaVan.ServiceWeb.HelloWorldRequest = New IxdaVan.ServiceWeb.HelloWorldRequest()
        inValue.Body = New IxdaVan.ServiceWeb.HelloWorldRequestBody()
        ' The cast to the interface sends the call to the contract implementation above. A call to
        ' HelloWorld with no cast would resolve to this parameterless overload again.
        Dim retVal As IxdaVan.ServiceWeb.HelloWorldResponse = CType(Me,IxdaVan.ServiceWeb.IpGetSoap).HelloWorld(inValue)
        Return retVal.Body.HelloWorldResult
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function HelloWorldAsync(ByVal request As IxdaVan.ServiceWeb.HelloWorldRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.HelloWorldResponse) Implements IxdaVan.ServiceWeb.IpGetSoap.HelloWorldAsync
        Return MyBase.Channel.HelloWorldAsync(request)
    End Function
    
    ''' <summary>
    ''' Task form. It returns the response wrapper rather than the string, so after awaiting, the
    ''' caller reads Body.HelloWorldResult.
    ''' </summary>
    Public Function HelloWorldAsync() As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.HelloWorldResponse)
        Dim inValue As IxdaVan.ServiceWeb.HelloWorldRequest = New IxdaVan.ServiceWeb.HelloWorldRequest()
        inValue.Body = New IxdaVan.ServiceWeb.HelloWorldRequestBody()
        Return CType(Me,IxdaVan.ServiceWeb.IpGetSoap).HelloWorldAsync(inValue)
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function SendAlarm(ByVal request As IxdaVan.ServiceWeb.SendAlarmRequest) As IxdaVan.ServiceWeb.SendAlarmResponse Implements IxdaVan.ServiceWeb.IpGetSoap.SendAlarm
        Return MyBase.Channel.SendAlarm(request)
    End Function
    
    ''' <summary>
    ''' Copies the three arguments into a new body and returns SendAlarmResult from the reply as a
    ''' Boolean. A Nothing argument is omitted from the message rather than sent.
    ''' </summary>
    Public Function SendAlarm(ByVal mail As String, ByVal Key As String, ByVal msg As String) As Boolean
        Dim inValue As IxdaVan.ServiceWeb.SendAlarmRequest = New IxdaVan.ServiceWeb.SendAlarmRequest()
        inValue.Body = New IxdaVan.ServiceWeb.SendAlarmRequestBody()
        inValue.Body.mail = mail
        inValue.Body.Key = Key
        inValue.Body.msg = msg
        Dim retVal As IxdaVan.ServiceWeb.SendAlarmResponse = CType(Me,IxdaVan.ServiceWeb.IpGetSoap).SendAlarm(inValue)
        Return retVal.Body.SendAlarmResult
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function SendAlarmAsync(ByVal request As IxdaVan.ServiceWeb.SendAlarmRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.SendAlarmResponse) Implements IxdaVan.ServiceWeb.IpGetSoap.SendAlarmAsync
        Return MyBase.Channel.SendAlarmAsync(request)
    End Function
    
    ''' <summary>
    ''' Builds the same body as the blocking SendAlarm. The returned Task completes with the full
    ''' SendAlarmResponse, not the Boolean.
    ''' </summary>
    Public Function SendAlarmAsync(ByVal mail As String, ByVal Key As String, ByVal msg As String) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.SendAlarmResponse)
        Dim inValue As IxdaVan.ServiceWeb.SendAlarmRequest = New IxdaVan.ServiceWeb.SendAlarmRequest()
        inValue.Body = New IxdaVan.ServiceWeb.SendAlarmRequestBody()
        inValue.Body.mail = mail
        inValue.Body.Key = Key
        inValue.Body.msg = msg
        Return CType(Me,IxdaVan.ServiceWeb.IpGetSoap).SendAlarmAsync(inValue)
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function UpdateUserIp(ByVal request As IxdaVan.ServiceWeb.UpdateUserIpRequest) As IxdaVan.ServiceWeb.UpdateUserIpResponse Implements IxdaVan.ServiceWeb.IpGetSoap.UpdateUserIp
        Return MyBase.Channel.UpdateUserIp(request)
    End Function
    
    ''' <summary>
    ''' Sends mail, key and mac in a new UpdateUserIp body and returns the reply's
    ''' UpdateUserIpResult as an Integer.
    ''' </summary>
    Public Function UpdateUserIp(ByVal mail As String, ByVal key As String, ByVal mac As String) As Integer
        Dim inValue As IxdaVan.ServiceWeb.UpdateUserIpRequest = New IxdaVan.ServiceWeb.UpdateUserIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.UpdateUserIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        inValue.Body.mac = mac
        Dim retVal As IxdaVan.ServiceWeb.UpdateUserIpResponse = CType(Me,IxdaVan.ServiceWeb.IpGetSoap).UpdateUserIp(inValue)
        Return retVal.Body.UpdateUserIpResult
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function UpdateUserIpAsync(ByVal request As IxdaVan.ServiceWeb.UpdateUserIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.UpdateUserIpResponse) Implements IxdaVan.ServiceWeb.IpGetSoap.UpdateUserIpAsync
        Return MyBase.Channel.UpdateUserIpAsync(request)
    End Function
    
    ''' <summary>
    ''' Task form of UpdateUserIp. The caller unwraps Body.UpdateUserIpResult from the completed
    ''' response.
    ''' </summary>
    Public Function UpdateUserIpAsync(ByVal mail As String, ByVal key As String, ByVal mac As String) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.UpdateUserIpResponse)
        Dim inValue As IxdaVan.ServiceWeb.UpdateUserIpRequest = New IxdaVan.ServiceWeb.UpdateUserIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.UpdateUserIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        inValue.Body.mac = mac
        Return CType(Me,IxdaVan.ServiceWeb.IpGetSoap).UpdateUserIpAsync(inValue)
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function UpdateIp(ByVal request As IxdaVan.ServiceWeb.UpdateIpRequest) As IxdaVan.ServiceWeb.UpdateIpResponse Implements IxdaVan.ServiceWeb.IpGetSoap.UpdateIp
        Return MyBase.Channel.UpdateIp(request)
    End Function
    
    ''' <summary>
    ''' Sends mail and key in a new UpdateIp body and returns the reply's UpdateIpResult as a
    ''' Boolean.
    ''' </summary>
    Public Function UpdateIp(ByVal mail As String, ByVal key As String) As Boolean
        Dim inValue As IxdaVan.ServiceWeb.UpdateIpRequest = New IxdaVan.ServiceWeb.UpdateIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.UpdateIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        Dim retVal As IxdaVan.ServiceWeb.UpdateIpResponse = CType(Me,IxdaVan.ServiceWeb.IpGetSoap).UpdateIp(inValue)
        Return retVal.Body.UpdateIpResult
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function UpdateIpAsync(ByVal request As IxdaVan.ServiceWeb.UpdateIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.UpdateIpResponse) Implements IxdaVan.ServiceWeb.IpGetSoap.UpdateIpAsync
        Return MyBase.Channel.UpdateIpAsync(request)
    End Function
    
    ''' <summary>
    ''' The Task completes with the whole UpdateIpResponse, so the caller reads Body.UpdateIpResult
    ''' after awaiting.
    ''' </summary>
    Public Function UpdateIpAsync(ByVal mail As String, ByVal key As String) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.UpdateIpResponse)
        Dim inValue As IxdaVan.ServiceWeb.UpdateIpRequest = New IxdaVan.ServiceWeb.UpdateIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.UpdateIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        Return CType(Me,IxdaVan.ServiceWeb.IpGetSoap).UpdateIpAsync(inValue)
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function SetUserIp(ByVal request As IxdaVan.ServiceWeb.SetUserIpRequest) As IxdaVan.ServiceWeb.SetUserIpResponse Implements IxdaVan.ServiceWeb.IpGetSoap.SetUserIp
        Return MyBase.Channel.SetUserIp(request)
    End Function
    
    ''' <summary>
    ''' Same pattern as UpdateIp: mail and key go in, and SetUserIpResult comes back as a Boolean.
    ''' </summary>
    Public Function SetUserIp(ByVal mail As String, ByVal key As String) As Boolean
        Dim inValue As IxdaVan.ServiceWeb.SetUserIpRequest = New IxdaVan.ServiceWeb.SetUserIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.SetUserIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        Dim retVal As IxdaVan.ServiceWeb.SetUserIpResponse = CType(Me,IxdaVan.ServiceWeb.IpGetSoap).SetUserIp(inValue)
        Return retVal.Body.SetUserIpResult
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function SetUserIpAsync(ByVal request As IxdaVan.ServiceWeb.SetUserIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.SetUserIpResponse) Implements IxdaVan.ServiceWeb.IpGetSoap.SetUserIpAsync
        Return MyBase.Channel.SetUserIpAsync(request)
    End Function
    
    ''' <summary>
    ''' Task form of SetUserIp, returning the response wrapper.
    ''' </summary>
    Public Function SetUserIpAsync(ByVal mail As String, ByVal key As String) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.SetUserIpResponse)
        Dim inValue As IxdaVan.ServiceWeb.SetUserIpRequest = New IxdaVan.ServiceWeb.SetUserIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.SetUserIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        Return CType(Me,IxdaVan.ServiceWeb.IpGetSoap).SetUserIpAsync(inValue)
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function IpActual(ByVal request As IxdaVan.ServiceWeb.IpActualRequest) As IxdaVan.ServiceWeb.IpActualResponse Implements IxdaVan.ServiceWeb.IpGetSoap.IpActual
        Return MyBase.Channel.IpActual(request)
    End Function
    
    ''' <summary>
    ''' Sends an empty body, since the operation takes no arguments, and returns IpActualResult as a
    ''' string.
    ''' </summary>
    Public Function IpActual() As String
        Dim inValue As IxdaVan.ServiceWeb.IpActualRequest = New IxdaVan.ServiceWeb.IpActualRequest()
        inValue.Body = New IxdaVan.ServiceWeb.IpActualRequestBody()
        Dim retVal As IxdaVan.ServiceWeb.IpActualResponse = CType(Me,IxdaVan.ServiceWeb.IpGetSoap).IpActual(inValue)
        Return retVal.Body.IpActualResult
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function IpActualAsync(ByVal request As IxdaVan.ServiceWeb.IpActualRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.IpActualResponse) Implements IxdaVan.ServiceWeb.IpGetSoap.IpActualAsync
        Return MyBase.Channel.IpActualAsync(request)
    End Function
    
    ''' <summary>
    ''' Task form of IpActual. The caller reads Body.IpActualResult from the completed response.
    ''' </summary>
    Public Function IpActualAsync() As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.IpActualResponse)
        Dim inValue As IxdaVan.ServiceWeb.IpActualRequest = New IxdaVan.ServiceWeb.IpActualRequest()
        inValue.Body = New IxdaVan.ServiceWeb.IpActualRequestBody()
        Return CType(Me,IxdaVan.ServiceWeb.IpGetSoap).IpActualAsync(inValue)
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function GetIp(ByVal request As IxdaVan.ServiceWeb.GetIpRequest) As IxdaVan.ServiceWeb.GetIpResponse Implements IxdaVan.ServiceWeb.IpGetSoap.GetIp
        Return MyBase.Channel.GetIp(request)
    End Function
    
    ''' <summary>
    ''' Sends mail and key and returns GetIpResult as a string, unchanged from the reply.
    ''' </summary>
    Public Function GetIp(ByVal mail As String, ByVal key As String) As String
        Dim inValue As IxdaVan.ServiceWeb.GetIpRequest = New IxdaVan.ServiceWeb.GetIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.GetIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        Dim retVal As IxdaVan.ServiceWeb.GetIpResponse = CType(Me,IxdaVan.ServiceWeb.IpGetSoap).GetIp(inValue)
        Return retVal.Body.GetIpResult
    End Function
    
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Function GetIpAsync(ByVal request As IxdaVan.ServiceWeb.GetIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.GetIpResponse) Implements IxdaVan.ServiceWeb.IpGetSoap.GetIpAsync
        Return MyBase.Channel.GetIpAsync(request)
    End Function
    
    ''' <summary>
    ''' Task form of GetIp. It builds the same body as the blocking overload and returns the
    ''' response wrapper for the caller to unwrap.
    ''' </summary>
    Public Function GetIpAsync(ByVal mail As String, ByVal key As String) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.GetIpResponse)
        Dim inValue As IxdaVan.ServiceWeb.GetIpRequest = New IxdaVan.ServiceWeb.GetIpRequest()
        inValue.Body = New IxdaVan.ServiceWeb.GetIpRequestBody()
        inValue.Body.mail = mail
        inValue.Body.key = key
        Return CType(Me,IxdaVan.ServiceWeb.IpGetSoap).GetIpAsync(inValue)
    End Function
End Class
End Namespace
