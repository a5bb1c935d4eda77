Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace ServiceWeb

    ''' <summary>
    ''' The SOAP contract exposes a single operation. Callers and the service match on the Action
    ''' string, so changing it breaks calls.
    ''' </summary>
    <ServiceContract(Namespace:="http://service.example/")> _
    Public Interface ServiceGaldaroSoap

        <OperationContract(Action:="http://service.example/HelloWorld", ReplyAction:="*")> _
        Function HelloWorld() As String

    End Interface

    ''' <summary>
    ''' Unwrapped message contract: Body is the only body member, so the SOAP body holds a
    ''' HelloWorld element directly, with no outer wrapper.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class HelloWorldRequest

        ''' <summary>
        ''' Name, namespace and Order 0 fix the body element that the serializer writes and expects.
        ''' </summary>
        <MessageBodyMemberAttribute(Name:="HelloWorld", [Namespace]:="http://service.example/", Order:=0)>
        Public Body As HelloWorldRequestBody

        ''' <summary>
        ''' The parameterless constructor leaves Body as Nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As HelloWorldRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Empty data contract, so the HelloWorld request element carries no child data.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute()>
    Public Class HelloWorldRequestBody

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' Mirror of the request contract for the reply, whose body element is HelloWorldResponse.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class HelloWorldResponse

        <MessageBodyMemberAttribute(Name:="HelloWorldResponse", [Namespace]:="http://service.example/", Order:=0)>
        Public Body As HelloWorldResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As HelloWorldResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://service.example/")>
    Public Class HelloWorldResponseBody

        ''' <summary>
        ''' With EmitDefaultValue False, the element is left out of the message when
        ''' HelloWorldResult is Nothing.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public HelloWorldResult As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal HelloWorldResult As String)
            MyBase.New()
            Me.HelloWorldResult = HelloWorldResult
        End Sub
    End Class

    ''' <summary>
    ''' Same unwrapped pattern for a SendAlarm request. The body type SendAlarmRequestBody decides
    ''' which elements the message carries.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class SendAlarmRequest

        <MessageBodyMemberAttribute(Name:="SendAlarm", [Namespace]:="http://service.example/", Order:=0)>
        Public Body As SendAlarmRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Sets Body directly; passing Nothing produces a message without a SendAlarm body element.
        ''' </summary>
        Public Sub New(ByVal Body As SendAlarmRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

End Namespace
