' Declares the WCF service contract that the client proxy implements, mapping each SOAP action in
' the service namespace to a pair of request and response message types. Each operation appears
' twice: once as a blocking call and once returning a Task. Both members of a pair carry the same
' Action, so WCF treats them as one operation with two calling styles, not as two operations. The
' client class in Reference.vb implements this interface and forwards each member to its channel,
' so a change of signature or attribute here must be matched there.
Imports System.CodeDom.Compiler
Imports System.ServiceModel

Namespace ServiceWeb
    
''' <summary>
''' ConfigurationName is the contract name that endpoint entries in the application configuration
''' refer to. If it is changed here but not in the configuration, the client finds no matching
''' endpoint. Namespace sets the XML namespace of the messages and must stay equal to the one the
''' service uses.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute(Namespace:="http://ipservice.example/", ConfigurationName:="ServiceWeb.IpGetSoap")>  _
Public Interface IpGetSoap
    
    ''' <summary>
    ''' The Action string is sent as the SOAP action of the request and ties this method to one
    ''' service operation. Each pair below follows the same pattern, with its own action under the
    ''' same namespace.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/HelloWorld", ReplyAction:="*")>  _
    Function HelloWorld(ByVal request As IxdaVan.ServiceWeb.HelloWorldRequest) As IxdaVan.ServiceWeb.HelloWorldResponse
    
    ''' <summary>
    ''' This is the Task form of HelloWorld. It shares the synchronous member's Action, and that
    ''' shared value is what pairs the two. If one Action is edited without the other, they stop
    ''' being two forms of one operation.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/HelloWorld", ReplyAction:="*")>  _
    Function HelloWorldAsync(ByVal request As IxdaVan.ServiceWeb.HelloWorldRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.HelloWorldResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/SendAlarm", ReplyAction:="*")>  _
    Function SendAlarm(ByVal request As IxdaVan.ServiceWeb.SendAlarmRequest) As IxdaVan.ServiceWeb.SendAlarmResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/SendAlarm", ReplyAction:="*")>  _
    Function SendAlarmAsync(ByVal request As IxdaVan.ServiceWeb.SendAlarmRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.SendAlarmResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/UpdateUserIp", ReplyAction:="*")>  _
    Function UpdateUserIp(ByVal request As IxdaVan.ServiceWeb.UpdateUserIpRequest) As IxdaVan.ServiceWeb.UpdateUserIpResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/UpdateUserIp", ReplyAction:="*")>  _
    Function UpdateUserIpAsync(ByVal request As IxdaVan.ServiceWeb.UpdateUserIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.UpdateUserIpResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/UpdateIp", ReplyAction:="*")>  _
    Function UpdateIp(ByVal request As IxdaVan.ServiceWeb.UpdateIpRequest) As IxdaVan.ServiceWeb.UpdateIpResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/UpdateIp", ReplyAction:="*")>  _
    Function UpdateIpAsync(ByVal request As IxdaVan.ServiceWeb.UpdateIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.UpdateIpResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/SetUserIp", ReplyAction:="*")>  _
    Function SetUserIp(ByVal request As IxdaVan.ServiceWeb.SetUserIpRequest) As IxdaVan.ServiceWeb.SetUserIpResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/SetUserIp", ReplyAction:="*")>  _
    Function SetUserIpAsync(ByVal request As IxdaVan.ServiceWeb.SetUserIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.SetUserIpResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/IpActual", ReplyAction:="*")>  _
    Function IpActual(ByVal request As IxdaVan.ServiceWeb.IpActualRequest) As IxdaVan.ServiceWeb.IpActualResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/IpActual", ReplyAction:="*")>  _
    Function IpActualAsync(ByVal request As IxdaVan.ServiceWeb.IpActualRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.IpActualResponse)
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/GetIp", ReplyAction:="*")>  _
    Function GetIp(ByVal request As IxdaVan.ServiceWeb.GetIpRequest) As IxdaVan.ServiceWeb.GetIpResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ipservice.example/GetIp", ReplyAction:="*")>  _
    Function GetIpAsync(ByVal request As IxdaVan.ServiceWeb.GetIpRequest) As System.Threading.Tasks.Task(Of IxdaVan.ServiceWeb.GetIpResponse)
End Interface
End Namespace
