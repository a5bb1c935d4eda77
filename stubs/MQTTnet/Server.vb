' Stand-in for the MQTTnet library: the broker. It listens on this machine (127.0.0.1), routes
' PUBLISH to the subscribers whose topic filter matches ('+', '#'), keeps retained messages and
' calls the subscription and message interceptors.
Imports MQTTnet.Packets

Namespace MQTTnet.Server

    Public Class MqttSubscriptionInterceptorContext
        Public Property ClientId As String
        Public Property TopicFilter As TopicFilter
        Public Property AcceptSubscription As Boolean = True
    End Class

    Public Class MqttApplicationMessageInterceptorContext
        Public Property ClientId As String
        Public Property ApplicationMessage As MqttApplicationMessage
        Public Property AcceptPublish As Boolean = True
    End Class

    Public Interface IMqttServerOptions
        ReadOnly Property ConnectionBacklog As Integer
        ReadOnly Property Port As Integer
        ReadOnly Property SubscriptionInterceptor As Action(Of MqttSubscriptionInterceptorContext)
        ReadOnly Property ApplicationMessageInterceptor As Action(Of MqttApplicationMessageInterceptorContext)
    End Interface

    Public Class MqttServerOptions
        Implements IMqttServerOptions
        Public Property ConnectionBacklog As Integer = 10 Implements IMqttServerOptions.ConnectionBacklog
        Public Property Port As Integer = 1883 Implements IMqttServerOptions.Port
        Public Property SubscriptionInterceptor As Action(Of MqttSubscriptionInterceptorContext) Implements IMqttServerOptions.SubscriptionInterceptor
        Public Property ApplicationMessageInterceptor As Action(Of MqttApplicationMessageInterceptorContext) Implements IMqttServerOptions.ApplicationMessageInterceptor
    End Class

    Public Class MqttServerOptionsBuilder
        Private ReadOnly Options As New MqttServerOptions

        Public Function WithConnectionBacklog(value As Integer) As MqttServerOptionsBuilder
            Options.ConnectionBacklog = value
            Return Me
        End Function

        Public Function WithDefaultEndpointPort(value As Integer) As MqttServerOptionsBuilder
            Options.Port = value
            Return Me
        End Function

        Public Function WithSubscriptionInterceptor(value As Action(Of MqttSubscriptionInterceptorContext)) As MqttServerOptionsBuilder
            Options.SubscriptionInterceptor = value
            Return Me
        End Function

        Public Function WithApplicationMessageInterceptor(value As Action(Of MqttApplicationMessageInterceptorContext)) As MqttServerOptionsBuilder
            Options.ApplicationMessageInterceptor = value
            Return Me
        End Function

        Public Function Build() As IMqttServerOptions
            Return Options
        End Function
    End Class

    Public Interface IMqttServer
        Function StartAsync(options As IMqttServerOptions) As Task
        Function StopAsync() As Task
        Function PublishAsync(message As MqttApplicationMessage) As Task
    End Interface

    Public Class MqttServer
        Implements IMqttServer

        Private Class Session
            Public Channel As MqttChannel
            Public ClientId As String
            Public ReadOnly Filters As New Dictionary(Of String, MqttQualityOfServiceLevel)
        End Class

        Private Options As IMqttServerOptions
        Private Listener As TcpListener
        Private ReadOnly Sessions As New List(Of Session)
        Private ReadOnly Retained As New Dictionary(Of String, MqttApplicationMessage)
        Private ReadOnly Gate As New Object

        Public Function StartAsync(options As IMqttServerOptions) As Task Implements IMqttServer.StartAsync
            Me.Options = options
            ' Binds to the loopback address only, so clients on other machines cannot connect;
            ' MQTTnet's default endpoint listens on all IPv4 interfaces.
            Listener = New TcpListener(IPAddress.Loopback, options.Port)
            Listener.Start(options.ConnectionBacklog)
            Dim acceptor As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
            acceptor.Start()
            Return Task.CompletedTask
        End Function

        Public Function StopAsync() As Task Implements IMqttServer.StopAsync
            If Listener IsNot Nothing Then Listener.Stop()
            SyncLock Gate
                For Each s As Session In Sessions
                    s.Channel.Close()
                Next
                Sessions.Clear()
            End SyncLock
            Return Task.CompletedTask
        End Function

        Public Function PublishAsync(message As MqttApplicationMessage) As Task Implements IMqttServer.PublishAsync
            Route(message)
            Return Task.CompletedTask
        End Function

        Private Sub AcceptLoop()
            Try
                While True
                    Dim tcp As TcpClient = Listener.AcceptTcpClient()
                    Dim s As New Session With {.Channel = New MqttChannel(tcp)}
                    Dim t As New Thread(Sub() Serve(s)) With {.IsBackground = True}
                    t.Start()
                End While
            Catch
                ' the listener was stopped
            End Try
        End Sub

        Private Sub Serve(s As Session)
            Try
                Dim connect As MqttPacket = s.Channel.Read()
                If connect Is Nothing OrElse connect.Type <> MqttPacketType.Connect Then Return
                connect.ReadString() ' protocol name
                connect.Position += 4 ' level, flags, keep alive
                s.ClientId = connect.ReadString()
                s.Channel.Write(MqttPacketType.ConnAck, 0, New Byte() {0, 0})
                SyncLock Gate
                    Sessions.Add(s)
                End SyncLock
                While True
                    Dim packet As MqttPacket = s.Channel.Read()
                    If packet Is Nothing Then Exit While
                    Select Case packet.Type
                        Case MqttPacketType.Publish
                            Dim message As MqttApplicationMessage = s.Channel.ReceivePublish(packet)
                            Dim context As New MqttApplicationMessageInterceptorContext With {.ClientId = s.ClientId, .ApplicationMessage = message}
                            If Options.ApplicationMessageInterceptor IsNot Nothing Then Options.ApplicationMessageInterceptor.Invoke(context)
                            If context.AcceptPublish Then Route(context.ApplicationMessage)
                        Case MqttPacketType.Subscribe
                            Subscribe(s, packet)
                        Case MqttPacketType.Unsubscribe
                            Dim packetId As Integer = packet.ReadUInt16()
                            While packet.Remaining > 0
                                Dim topic As String = packet.ReadString()
                                SyncLock Gate
                                    s.Filters.Remove(topic)
                                End SyncLock
                            End While
                            s.Channel.WriteId(MqttPacketType.UnsubAck, packetId)
                        Case MqttPacketType.PingReq
                            s.Channel.Write(MqttPacketType.PingResp, 0, New Byte() {})
                        Case MqttPacketType.Disconnect
                            Exit While
                        Case Else
                            s.Channel.AnswerHandshake(packet)
                    End Select
                End While
            Catch
                ' the connection dropped
            Finally
                SyncLock Gate
                    Sessions.Remove(s)
                End SyncLock
                s.Channel.Close()
            End Try
        End Sub

        Private Sub Subscribe(s As Session, packet As MqttPacket)
            Dim packetId As Integer = packet.ReadUInt16()
            Dim codes As New List(Of Byte)(MqttChannel.UInt16Bytes(packetId))
            Dim accepted As New List(Of String)
            While packet.Remaining > 0
                Dim filter As New TopicFilter With {.Topic = packet.ReadString()}
                filter.QualityOfServiceLevel = CType(Math.Min(packet.Body(packet.Position) And 3, 2), MqttQualityOfServiceLevel)
                packet.Position += 1
                Dim context As New MqttSubscriptionInterceptorContext With {.ClientId = s.ClientId, .TopicFilter = filter}
                If Options.SubscriptionInterceptor IsNot Nothing Then Options.SubscriptionInterceptor.Invoke(context)
                If context.AcceptSubscription Then
                    SyncLock Gate
                        s.Filters(filter.Topic) = filter.QualityOfServiceLevel
                    End SyncLock
                    accepted.Add(filter.Topic)
                    codes.Add(CByte(filter.QualityOfServiceLevel))
                Else
                    codes.Add(&H80)
                End If
            End While
            s.Channel.Write(MqttPacketType.SubAck, 0, codes.ToArray())
            Dim retainedNow As List(Of MqttApplicationMessage)
            SyncLock Gate
                retainedNow = Retained.Values.ToList()
            End SyncLock
            For Each m As MqttApplicationMessage In retainedNow
                Dim filters As String() = accepted.Where(Function(f) MqttChannel.TopicMatches(f, m.Topic)).ToArray()
                If filters.Length > 0 Then
                    Dim qos As MqttQualityOfServiceLevel = CType(Math.Min(CInt(m.QualityOfServiceLevel), filters.Max(Function(f) CInt(s.Filters(f)))), MqttQualityOfServiceLevel)
                    s.Channel.WritePublish(m, qos, True)
                End If
            Next
        End Sub

        Private Sub Route(message As MqttApplicationMessage)
            Dim targets As New List(Of KeyValuePair(Of Session, MqttQualityOfServiceLevel))
            SyncLock Gate
                If message.Retain Then
                    If message.Payload.Length = 0 Then
                        Retained.Remove(message.Topic)
                    Else
                        Retained(message.Topic) = message
                    End If
                End If
                For Each s As Session In Sessions
                    Dim granted As Integer = -1
                    For Each f As KeyValuePair(Of String, MqttQualityOfServiceLevel) In s.Filters
                        If MqttChannel.TopicMatches(f.Key, message.Topic) Then granted = Math.Max(granted, CInt(f.Value))
                    Next
                    If granted >= 0 Then
                        targets.Add(New KeyValuePair(Of Session, MqttQualityOfServiceLevel)(s, CType(Math.Min(granted, CInt(message.QualityOfServiceLevel)), MqttQualityOfServiceLevel)))
                    End If
                Next
            End SyncLock
            For Each t As KeyValuePair(Of Session, MqttQualityOfServiceLevel) In targets
                Try
                    t.Key.Channel.WritePublish(message, t.Value, False)
                Catch
                    t.Key.Channel.Close()
                End Try
            Next
        End Sub
    End Class

End Namespace
