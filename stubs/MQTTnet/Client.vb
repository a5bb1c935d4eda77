' Stand-in for the MQTTnet library: the client options and the managed client, which connects in
' the background, reconnects, subscribes and publishes over MQTT 3.1.1.
Imports MQTTnet.Client
Imports MQTTnet.Packets

Namespace MQTTnet.Client

    Public Interface IMqttClientOptions
        ReadOnly Property ClientId As String
        ReadOnly Property Server As String
        ReadOnly Property Port As Integer
    End Interface

    Public Class MqttClientOptions
        Implements IMqttClientOptions
        Public Property ClientId As String = Guid.NewGuid().ToString("N") Implements IMqttClientOptions.ClientId
        Public Property Server As String Implements IMqttClientOptions.Server
        Public Property Port As Integer = 1883 Implements IMqttClientOptions.Port
    End Class

    Public Class MqttClientOptionsBuilder
        Private ReadOnly Options As New MqttClientOptions

        Public Function WithClientId(id As String) As MqttClientOptionsBuilder
            Options.ClientId = id
            Return Me
        End Function

        Public Function WithTcpServer(server As String, Optional port As Integer? = Nothing) As MqttClientOptionsBuilder
            Options.Server = server
            If port.HasValue Then Options.Port = port.Value
            Return Me
        End Function

        Public Function Build() As IMqttClientOptions
            If String.IsNullOrEmpty(Options.Server) Then Throw New ArgumentException("A server is required.")
            Return Options
        End Function
    End Class

    Public Class MqttClientConnectedEventArgs
        Inherits EventArgs
    End Class

    Public Class MqttClientDisconnectedEventArgs
        Inherits EventArgs
        Public Sub New(ex As Exception)
            Exception = ex
        End Sub
        Public ReadOnly Property Exception As Exception
    End Class

End Namespace

Namespace MQTTnet.ManagedClient

    Public Interface IManagedMqttClientOptions
        ReadOnly Property ClientOptions As IMqttClientOptions
        ReadOnly Property AutoReconnectDelay As TimeSpan
    End Interface

    Public Class ManagedMqttClientOptions
        Implements IManagedMqttClientOptions
        Public Property ClientOptions As IMqttClientOptions Implements IManagedMqttClientOptions.ClientOptions
        Public Property AutoReconnectDelay As TimeSpan = TimeSpan.FromSeconds(5) Implements IManagedMqttClientOptions.AutoReconnectDelay
    End Class

    Public Class ManagedMqttClientOptionsBuilder
        Private ReadOnly Options As New ManagedMqttClientOptions

        Public Function WithClientOptions(options As IMqttClientOptions) As ManagedMqttClientOptionsBuilder
            Me.Options.ClientOptions = options
            Return Me
        End Function

        Public Function Build() As IManagedMqttClientOptions
            If Options.ClientOptions Is Nothing Then Throw New ArgumentException("Client options are required.")
            Return Options
        End Function
    End Class

    Public Interface IManagedMqttClient
        ReadOnly Property IsConnected As Boolean
        Event Connected As EventHandler(Of MqttClientConnectedEventArgs)
        Event Disconnected As EventHandler(Of MqttClientDisconnectedEventArgs)
        Event ApplicationMessageReceived As EventHandler(Of MqttApplicationMessageReceivedEventArgs)
        Function StartAsync(options As IManagedMqttClientOptions) As Task
        Function StopAsync() As Task
        Function PublishAsync(message As MqttApplicationMessage) As Task
        Function SubscribeAsync(ParamArray filters As TopicFilter()) As Task
    End Interface

    ''' <summary>
    ''' Keeps one connection up from a background thread; what is published while it is down waits
    ''' in a queue, and the subscriptions are made again on each connection.
    ''' </summary>
    Public Class ManagedMqttClient
        Implements IManagedMqttClient

        Private Options As IManagedMqttClientOptions
        Private Channel As MqttChannel
        Private Running As Boolean
        Private Worker As Thread
        Private ReadOnly Pending As New Queue(Of MqttApplicationMessage)
        Private ReadOnly Subscriptions As New Dictionary(Of String, TopicFilter)
        Private ReadOnly Gate As New Object
        Private Const KeepAlive As Integer = 30

        Public Event Connected As EventHandler(Of MqttClientConnectedEventArgs) Implements IManagedMqttClient.Connected
        Public Event Disconnected As EventHandler(Of MqttClientDisconnectedEventArgs) Implements IManagedMqttClient.Disconnected
        Public Event ApplicationMessageReceived As EventHandler(Of MqttApplicationMessageReceivedEventArgs) Implements IManagedMqttClient.ApplicationMessageReceived

        Public ReadOnly Property IsConnected As Boolean Implements IManagedMqttClient.IsConnected
            Get
                Return Channel IsNot Nothing
            End Get
        End Property

        Public Function StartAsync(options As IManagedMqttClientOptions) As Task Implements IManagedMqttClient.StartAsync
            If Running Then Throw New InvalidOperationException("The managed client is already started.")
            Me.Options = options
            Running = True
            Worker = New Thread(AddressOf Run) With {.IsBackground = True}
            Worker.Start()
            Return Task.CompletedTask
        End Function

        Public Function StopAsync() As Task Implements IManagedMqttClient.StopAsync
            Running = False
            Dim ch As MqttChannel = Channel
            If ch IsNot Nothing Then
                Try
                    ch.Write(MqttPacketType.Disconnect, 0, New Byte() {})
                Catch
                End Try
                ch.Close()
            End If
            Return Task.CompletedTask
        End Function

        Public Function PublishAsync(message As MqttApplicationMessage) As Task Implements IManagedMqttClient.PublishAsync
            SyncLock Gate
                Pending.Enqueue(message)
            End SyncLock
            Flush()
            Return Task.CompletedTask
        End Function

        Public Function SubscribeAsync(ParamArray filters As TopicFilter()) As Task Implements IManagedMqttClient.SubscribeAsync
            Dim ch As MqttChannel = Channel
            SyncLock Gate
                For Each f As TopicFilter In filters
                    Subscriptions(f.Topic) = f
                Next
            End SyncLock
            If ch IsNot Nothing Then SendSubscribe(ch, filters)
            Return Task.CompletedTask
        End Function

        Private Sub SendSubscribe(ch As MqttChannel, filters As IEnumerable(Of TopicFilter))
            If Not filters.Any() Then Return
            Dim body As New List(Of Byte)(MqttChannel.UInt16Bytes(ch.NewPacketId()))
            For Each f As TopicFilter In filters
                body.AddRange(MqttChannel.StringBytes(f.Topic))
                body.Add(CByte(f.QualityOfServiceLevel))
            Next
            Try
                ch.Write(MqttPacketType.Subscribe, 2, body.ToArray())
            Catch
                ch.Close()
            End Try
        End Sub

        Private Sub Flush()
            Dim ch As MqttChannel = Channel
            If ch Is Nothing Then Return
            SyncLock Gate
                Try
                    While Pending.Count > 0
                        Dim m As MqttApplicationMessage = Pending.Peek()
                        ch.WritePublish(m, m.QualityOfServiceLevel, m.Retain)
                        ' A message leaves the queue as soon as its bytes are written, with no
                        ' wait for PUBACK or for PUBREC/PUBCOMP. The library's managed client
                        ' removes a queued message only after its publish has completed, so a
                        ' connection that breaks mid-handshake does not lose it there.
                        Pending.Dequeue()
                    End While
                Catch
                    ch.Close()
                End Try
            End SyncLock
        End Sub

        Private Sub Run()
            While Running
                Dim failure As Exception = Nothing
                Dim ch As MqttChannel = Nothing
                Try
                    ' Only a plain TCP connection is made; the library's client options can also
                    ' select TLS or WebSocket, which this stub's builder cannot express.
                    Dim tcp As New TcpClient()
                    tcp.Connect(Options.ClientOptions.Server, Options.ClientOptions.Port)
                    ch = New MqttChannel(tcp)
                    Dim body As New List(Of Byte)(MqttChannel.StringBytes("MQTT"))
                    body.Add(4) ' protocol level 3.1.1
                    ' Each connection here asks for a clean session, sends no user name or
                    ' password, and uses a keep-alive fixed at 30 seconds. The library takes all
                    ' three from the client options, which this stub does not offer.
                    body.Add(2) ' clean session
                    body.AddRange(MqttChannel.UInt16Bytes(KeepAlive))
                    body.AddRange(MqttChannel.StringBytes(Options.ClientOptions.ClientId))
                    ch.Write(MqttPacketType.Connect, 0, body.ToArray())
                    Dim ack As MqttPacket = ch.Read()
                    If ack Is Nothing OrElse ack.Type <> MqttPacketType.ConnAck OrElse ack.Body(1) <> 0 Then
                        Throw New IOException("The broker refused the connection.")
                    End If
                    tcp.ReceiveTimeout = KeepAlive * 500
                    Channel = ch
                    SyncLock Gate
                        SendSubscribe(ch, Subscriptions.Values.ToList())
                    End SyncLock
                    RaiseEvent Connected(Me, New MqttClientConnectedEventArgs())
                    Flush()
                    ReadLoop(ch)
                Catch ex As Exception
                    failure = ex
                End Try
                If ch IsNot Nothing Then ch.Close()
                If Channel IsNot Nothing Then
                    Channel = Nothing
                    RaiseEvent Disconnected(Me, New MqttClientDisconnectedEventArgs(failure))
                End If
                If Running Then Thread.Sleep(Options.AutoReconnectDelay)
            End While
        End Sub

        Private Sub ReadLoop(ch As MqttChannel)
            Dim pinged As Date = Date.Now
            While Running
                ' a ping each half keep-alive period, whether or not packets come in meanwhile
                If (Date.Now - pinged).TotalMilliseconds >= KeepAlive * 500 Then
                    ch.Write(MqttPacketType.PingReq, 0, New Byte() {})
                    pinged = Date.Now
                End If
                Dim packet As MqttPacket
                Try
                    packet = ch.Read()
                Catch ex As IOException When TypeOf ex.InnerException Is SocketException AndAlso
                        {SocketError.TimedOut, SocketError.WouldBlock}.Contains(CType(ex.InnerException, SocketException).SocketErrorCode)
                    ' the read timed out (WouldBlock under Mono): the ping above goes out now
                    Continue While
                End Try
                If packet Is Nothing Then Return
                If packet.Type = MqttPacketType.Publish Then
                    Dim message As MqttApplicationMessage = ch.ReceivePublish(packet)
                    RaiseEvent ApplicationMessageReceived(Me, New MqttApplicationMessageReceivedEventArgs(message))
                Else
                    ch.AnswerHandshake(packet)
                End If
            End While
        End Sub
    End Class

End Namespace
