Imports System.Runtime.Serialization
Imports System.ServiceModel

' The request and response messages of the IpGetSoap operations that Reference.vb and
' IpGetSoap.vb use, in the namespace of the IpGetSoap contract.
Namespace ServiceWeb

    ''' <summary>
    ''' Body elements are matched by field name and by this namespace, so mail, key and mac are the
    ''' names on the wire and must match the service's contract.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class UpdateUserIpRequestBody

        ''' <summary>
        ''' Order puts the elements in the sequence mail, key, mac. EmitDefaultValue:=False leaves
        ''' out a field that is Nothing instead of sending it as a nil element.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public mail As String

        ''' <summary>
        ''' Same rules as mail: a key that is Nothing is simply absent from the message.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>
        Public key As String

        ''' <summary>
        ''' Sent as given; this class checks neither its format nor whether it is set.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>
        Public mac As String

        ''' <summary>
        ''' All fields stay Nothing, so a body sent as built here is an empty UpdateUserIp element,
        ''' because EmitDefaultValue:=False drops each field.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal mail As String, ByVal key As String, ByVal mac As String)
            MyBase.New()
            ' Me. is needed because each parameter shadows the field of the same name; without it,
            ' the assignment would write the parameter to itself.
            Me.mail = mail
            Me.key = key
            Me.mac = mac
        End Sub
    End Class

    ''' <summary>
    ''' Has no data members, so this body serializes to an element with no children, and the
    ''' IpActual request sends nothing else.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class IpActualRequestBody

        Public Sub New()
            MyBase.New()
        End Sub
    End Class

    ''' <summary>
    ''' IsWrapped:=False adds no element for the class itself, so what goes into the SOAP body is
    ''' the Body member, under the name given on it.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class UpdateUserIpRequest

        ''' <summary>
        ''' The Name and Namespace given here, not the field or class name, decide which element the
        ''' service receives.
        ''' </summary>
        <MessageBodyMemberAttribute(Name:="UpdateUserIp", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As UpdateUserIpRequestBody

        ''' <summary>
        ''' Body stays Nothing until a caller assigns it; the second constructor sets it at once.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stores the given body as it is; whichever of its fields are set are what the service
        ''' receives.
        ''' </summary>
        Public Sub New(ByVal Body As UpdateUserIpRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Same shape as UpdateUserIpRequest; only the element name UpdateIp and the body type differ.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class UpdateIpRequest

        <MessageBodyMemberAttribute(Name:="UpdateIp", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As UpdateIpRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As UpdateIpRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Another single-member unwrapped request. Adding an operation means changing both the element
    ''' name and the body type, not just the class name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class SetUserIpRequest

        <MessageBodyMemberAttribute(Name:="SetUserIp", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As SetUserIpRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As SetUserIpRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Its body is the empty IpActualRequestBody, so the whole request is a single IpActual
    ''' element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class IpActualRequest

        <MessageBodyMemberAttribute(Name:="IpActual", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As IpActualRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As IpActualRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' The request for GetIp, built like the others: an assigned body becomes the GetIp element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class GetIpRequest

        <MessageBodyMemberAttribute(Name:="GetIp", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As GetIpRequestBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As GetIpRequestBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    ''' <summary>
    ''' Responses mirror the requests and are named after the operation plus Response; an incoming
    ''' reply fills Body only when its element has this name and namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class SendAlarmResponse

        <MessageBodyMemberAttribute(Name:="SendAlarmResponse", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As SendAlarmResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As SendAlarmResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class SendAlarmResponseBody

        ''' <summary>
        ''' False is the Boolean default, so a False result is never written, and a reply without
        ''' the element reads back as False; the caller cannot tell the two apart.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public SendAlarmResult As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal SendAlarmResult As Boolean)
            MyBase.New()
            Me.SendAlarmResult = SendAlarmResult
        End Sub
    End Class

    ''' <summary>
    ''' Carries the UpdateUserIpResponse element; the integer result sits in its body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class UpdateUserIpResponse

        <MessageBodyMemberAttribute(Name:="UpdateUserIpResponse", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As UpdateUserIpResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As UpdateUserIpResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class UpdateUserIpResponseBody

        ''' <summary>
        ''' 0 is the Integer default: a result of 0 is left out, and a missing element also gives 0,
        ''' so a check for 0 covers both cases.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public UpdateUserIpResult As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Builds a response holding the given result; a result of 0 is still left out when
        ''' serialized.
        ''' </summary>
        Public Sub New(ByVal UpdateUserIpResult As Integer)
            MyBase.New()
            Me.UpdateUserIpResult = UpdateUserIpResult
        End Sub
    End Class

    ''' <summary>
    ''' Same pattern for UpdateIp; its body holds a Boolean result.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class UpdateIpResponse

        <MessageBodyMemberAttribute(Name:="UpdateIpResponse", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As UpdateIpResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As UpdateIpResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class UpdateIpResponseBody

        ''' <summary>
        ''' As with SendAlarmResult, a False result and a missing element look the same.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public UpdateIpResult As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal UpdateIpResult As Boolean)
            MyBase.New()
            Me.UpdateIpResult = UpdateIpResult
        End Sub
    End Class

    ''' <summary>
    ''' The response for SetUserIp; as in the other unwrapped messages, Body is the only member, so
    ''' Order 0 has nothing to be ordered against.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class SetUserIpResponse

        <MessageBodyMemberAttribute(Name:="SetUserIpResponse", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As SetUserIpResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As SetUserIpResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class SetUserIpResponseBody

        ''' <summary>
        ''' A Boolean result under the same rule: False is never sent, and an absent element reads
        ''' as False.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public SetUserIpResult As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal SetUserIpResult As Boolean)
            MyBase.New()
            Me.SetUserIpResult = SetUserIpResult
        End Sub
    End Class

    ''' <summary>
    ''' The response for IpActual; Body carries the result as a string.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class IpActualResponse

        <MessageBodyMemberAttribute(Name:="IpActualResponse", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As IpActualResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As IpActualResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class IpActualResponseBody

        ''' <summary>
        ''' Nothing is the String default: a result of Nothing is not sent, and a missing element
        ''' reads back as Nothing, so callers must allow for Nothing before using the value.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public IpActualResult As String

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' A Nothing passed here is left out when serialized, just like the Nothing left by the
        ''' parameterless constructor.
        ''' </summary>
        Public Sub New(ByVal IpActualResult As String)
            MyBase.New()
            Me.IpActualResult = IpActualResult
        End Sub
    End Class

    ''' <summary>
    ''' The response for GetIp, with the same shape as IpActualResponse.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     MessageContractAttribute(IsWrapped:=False)>
    Public Class GetIpResponse

        <MessageBodyMemberAttribute(Name:="GetIpResponse", [Namespace]:="http://ipservice.example/", Order:=0)>
        Public Body As GetIpResponseBody

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Body As GetIpResponseBody)
            MyBase.New()
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     DataContractAttribute([Namespace]:="http://ipservice.example/")>
    Public Class GetIpResponseBody

        ''' <summary>
        ''' Same rule as IpActualResult: an absent element leaves this field as Nothing.
        ''' </summary>
        <DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>
        Public GetIpResult As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal GetIpResult As String)
            MyBase.New()
            Me.GetIpResult = GetIpResult
        End Sub
    End Class

End Namespace
