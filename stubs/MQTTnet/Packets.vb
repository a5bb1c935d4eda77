' Stand-in for the MQTTnet library: MQTT 3.1.1 packets on one TCP connection, shared by the
' client and the broker.
Namespace MQTTnet.Packets

    Public Enum MqttPacketType As Byte
        Connect = 1
        ConnAck = 2
        Publish = 3
        PubAck = 4
        PubRec = 5
        PubRel = 6
        PubComp = 7
        Subscribe = 8
        SubAck = 9
        Unsubscribe = 10
        UnsubAck = 11
        PingReq = 12
        PingResp = 13
        Disconnect = 14
    End Enum

    Public Class MqttPacket
        Public Type As MqttPacketType
        Public Flags As Byte
        Public Body As Byte()
        Public Position As Integer

        Public Function ReadUInt16() As Integer
            Dim v As Integer = Body(Position) * 256 + Body(Position + 1)
            Position += 2
            Return v
        End Function

        Public Function ReadString() As String
            Dim length As Integer = ReadUInt16()
            Dim s As String = Encoding.UTF8.GetString(Body, Position, length)
            Position += length
            Return s
        End Function

        Public ReadOnly Property Remaining As Integer
            Get
                Return Body.Length - Position
            End Get
        End Property
    End Class

    ''' <summary>One MQTT connection: reads whole packets and writes them one at a time.</summary>
    Public Class MqttChannel
        Private ReadOnly Client As TcpClient
        Private ReadOnly Stream As NetworkStream
        Private ReadOnly WriteLock As New Object
        Private NextId As Integer = 0

        Public Sub New(tcp As TcpClient)
            Client = tcp
            Stream = tcp.GetStream()
        End Sub

        Public Function NewPacketId() As Integer
            Return Interlocked.Increment(NextId) Mod 65535 + 1
        End Function

        ''' <summary>Returns Nothing when the peer closed the connection.</summary>
        Public Function Read() As MqttPacket
            Dim header As Integer = Stream.ReadByte()
            If header < 0 Then Return Nothing
            Dim length As Integer = 0, multiplier As Integer = 1, b As Integer
            ' This loop reads as many length bytes as have the continuation bit set, with no
            ' limit. MQTT 3.1.1 allows at most four bytes for the remaining length, and a longer
            ' one is malformed.
            Do
                b = Stream.ReadByte()
                If b < 0 Then Return Nothing
                length += (b And 127) * multiplier
                multiplier *= 128
            Loop While (b And 128) <> 0
            Dim body(length - 1) As Byte
            Dim got As Integer = 0
            While got < length
                Dim n As Integer = Stream.Read(body, got, length - got)
                If n <= 0 Then Return Nothing
                got += n
            End While
            Return New MqttPacket With {.Type = CType(header >> 4, MqttPacketType), .Flags = CByte(header And 15), .Body = body}
        End Function

        Public Sub Write(type As MqttPacketType, flags As Byte, body As Byte())
            Dim frame As New List(Of Byte) From {CByte((type << 4) Or flags)}
            Dim length As Integer = body.Length
            Do
                Dim digit As Integer = length Mod 128
                length \= 128
                If length > 0 Then digit = digit Or 128
                frame.Add(CByte(digit))
            Loop While length > 0
            frame.AddRange(body)
            SyncLock WriteLock
                Stream.Write(frame.ToArray(), 0, frame.Count)
                Stream.Flush()
            End SyncLock
        End Sub

        Public Sub WriteId(type As MqttPacketType, packetId As Integer)
            Write(type, If(type = MqttPacketType.PubRel, CByte(2), CByte(0)), UInt16Bytes(packetId))
        End Sub

        Public Sub WritePublish(message As MqttApplicationMessage, qos As MqttQualityOfServiceLevel, retain As Boolean)
            Dim body As New List(Of Byte)(StringBytes(message.Topic))
            If qos > MqttQualityOfServiceLevel.AtMostOnce Then body.AddRange(UInt16Bytes(NewPacketId()))
            body.AddRange(message.Payload)
            Write(MqttPacketType.Publish, CByte((qos << 1) Or If(retain, 1, 0)), body.ToArray())
        End Sub

        ''' <summary>
        ''' Answers the QoS handshakes of an incoming PUBLISH and returns its message.
        ''' </summary>
        Public Function ReceivePublish(packet As MqttPacket) As MqttApplicationMessage
            Dim message As New MqttApplicationMessage With {
                .QualityOfServiceLevel = CType((packet.Flags >> 1) And 3, MqttQualityOfServiceLevel),
                .Retain = (packet.Flags And 1) = 1}
            message.Topic = packet.ReadString()
            Dim packetId As Integer = 0
            If message.QualityOfServiceLevel > MqttQualityOfServiceLevel.AtMostOnce Then packetId = packet.ReadUInt16()
            message.Payload = packet.Body.Skip(packet.Position).ToArray()
            Select Case message.QualityOfServiceLevel
                Case MqttQualityOfServiceLevel.AtLeastOnce
                    WriteId(MqttPacketType.PubAck, packetId)
                Case MqttQualityOfServiceLevel.ExactlyOnce
                    ' At QoS 2 this stub answers PUBREC and returns the message at once. It keeps
                    ' no record of packet ids, so a PUBLISH that is sent again with the same id is
                    ' returned again. MQTT 3.1.1 requires a QoS 2 message to be delivered only
                    ' once.
                    WriteId(MqttPacketType.PubRec, packetId)
            End Select
            Return message
        End Function

        ''' <summary>
        ''' Answers the acknowledgements that need an answer (PUBREC and PUBREL); True when the
        ''' packet was one of the QoS handshake packets.
        ''' </summary>
        Public Function AnswerHandshake(packet As MqttPacket) As Boolean
            Select Case packet.Type
                Case MqttPacketType.PubRec
                    WriteId(MqttPacketType.PubRel, packet.ReadUInt16())
                Case MqttPacketType.PubRel
                    WriteId(MqttPacketType.PubComp, packet.ReadUInt16())
                Case MqttPacketType.PubAck, MqttPacketType.PubComp
                Case Else
                    Return False
            End Select
            Return True
        End Function

        Public Sub Close()
            Try
                Client.Close()
            Catch
            End Try
        End Sub

        Public Shared Function UInt16Bytes(value As Integer) As Byte()
            Return New Byte() {CByte((value >> 8) And 255), CByte(value And 255)}
        End Function

        Public Shared Function StringBytes(value As String) As Byte()
            Dim data As Byte() = Encoding.UTF8.GetBytes(value)
            Return UInt16Bytes(data.Length).Concat(data).ToArray()
        End Function

        ''' <summary>MQTT topic filter match: '+' is one level, a final '#' is any remaining levels.</summary>
        Public Shared Function TopicMatches(filter As String, topic As String) As Boolean
            Dim f As String() = filter.Split("/"c)
            Dim t As String() = topic.Split("/"c)
            For i As Integer = 0 To f.Length - 1
                If f(i) = "#" Then Return True
                If i >= t.Length Then Return False
                If f(i) <> "+" AndAlso f(i) <> t(i) Then Return False
            Next
            Return f.Length = t.Length
        End Function
    End Class

End Namespace
