' Stand-in for the MQTTnet library: the messages, builders and factory that the project calls,
' speaking MQTT 3.1.1 over TCP (see Packets.vb, Client.vb and Server.vb).
Imports System.Runtime.CompilerServices
Imports MQTTnet.ManagedClient
Imports MQTTnet.Server

Namespace MQTTnet

    Public Enum MqttQualityOfServiceLevel As Byte
        AtMostOnce = 0
        AtLeastOnce = 1
        ExactlyOnce = 2
    End Enum

    Public Class MqttApplicationMessage
        Public Property Topic As String
        Public Property Payload As Byte() = New Byte() {}
        Public Property QualityOfServiceLevel As MqttQualityOfServiceLevel
        Public Property Retain As Boolean
    End Class

    Public Module MqttApplicationMessageExtensions
        <Extension()>
        Public Function ConvertPayloadToString(message As MqttApplicationMessage) As String
            If message.Payload Is Nothing Then Return Nothing
            Return Encoding.UTF8.GetString(message.Payload)
        End Function
    End Module

    Public Class MqttApplicationMessageBuilder
        Private ReadOnly Message As New MqttApplicationMessage

        Public Function WithTopic(topic As String) As MqttApplicationMessageBuilder
            Message.Topic = topic
            Return Me
        End Function

        Public Function WithPayload(payload As String) As MqttApplicationMessageBuilder
            Message.Payload = If(payload Is Nothing, New Byte() {}, Encoding.UTF8.GetBytes(payload))
            Return Me
        End Function

        Public Function WithPayload(payload As Byte()) As MqttApplicationMessageBuilder
            Message.Payload = If(payload, New Byte() {})
            Return Me
        End Function

        Public Function WithExactlyOnceQoS() As MqttApplicationMessageBuilder
            Message.QualityOfServiceLevel = MqttQualityOfServiceLevel.ExactlyOnce
            Return Me
        End Function

        Public Function WithRetainFlag(Optional value As Boolean = True) As MqttApplicationMessageBuilder
            Message.Retain = value
            Return Me
        End Function

        ''' <summary>
        ''' Build hands out the builder's own message object, so calling the builder again changes a
        ''' message already built. The library's Build returns a new message on each call.
        ''' </summary>
        Public Function Build() As MqttApplicationMessage
            If String.IsNullOrEmpty(Message.Topic) Then Throw New ArgumentException("A topic is required.")
            Return Message
        End Function
    End Class

    Public Class TopicFilter
        Public Property Topic As String
        Public Property QualityOfServiceLevel As MqttQualityOfServiceLevel
    End Class

    Public Class TopicFilterBuilder
        Private ReadOnly Filter As New TopicFilter With {.QualityOfServiceLevel = MqttQualityOfServiceLevel.AtMostOnce}

        Public Function WithTopic(topic As String) As TopicFilterBuilder
            Filter.Topic = topic
            Return Me
        End Function

        ''' <summary>
        ''' As with the message builder, the same filter object is returned on every call, unlike
        ''' the library, which builds a new one.
        ''' </summary>
        Public Function Build() As TopicFilter
            If String.IsNullOrEmpty(Filter.Topic) Then Throw New ArgumentException("A topic is required.")
            Return Filter
        End Function
    End Class

    Public Class MqttApplicationMessageReceivedEventArgs
        Inherits EventArgs
        Public Sub New(message As MqttApplicationMessage)
            ApplicationMessage = message
        End Sub
        Public ReadOnly Property ApplicationMessage As MqttApplicationMessage
    End Class

    Public Class MqttFactory
        Public Function CreateManagedMqttClient() As IManagedMqttClient
            Return New ManagedMqttClient()
        End Function

        Public Function CreateMqttServer() As IMqttServer
            Return New MqttServer()
        End Function
    End Class

End Namespace
