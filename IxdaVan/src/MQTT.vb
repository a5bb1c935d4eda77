Imports MQTTnet
Imports System.IO
Imports System.Xml
Imports MQTTnet.Server

Module MQTT
    ''' <summary>
    ''' Becomes True only after StartAsync completes in Iniciar, and False again in Cerrar;
    ''' PublicarMqtt does nothing while it is False, and Iniciar returns early while it is True.
    ''' </summary>
    Public Conectado As Boolean = False
    Public Ip As String = "192.168.1.134"
    Public Port As Integer = 1884
    Dim MymqttServer As IMqttServer
    Dim Frm As Form1
    ''' <summary>
    ''' Maps each topic to its latest value: every topic named by a Sensores element starts at 0 and
    ''' is overwritten by each numeric message on that topic.
    ''' </summary>
    Public SensorValue As New Dictionary(Of String, Short)
    ''' <summary>
    ''' Maps each topic to a packed command, central * 1000 + index; the message interceptor unpacks
    ''' it before calling Frm.SelectComando.
    ''' </summary>
    Public VComando As New Dictionary(Of String, Short)
    ''' <summary>
    ''' Maps each topic to a gateway entry; a message on a listed topic is dispatched by the entry's
    ''' Tipo in Iniciar's interceptor.
    ''' </summary>
    Public PasarelaMqtt As New Dictionary(Of String, GaldaroMqtt)

    ''' <summary>
    ''' Publishes from the broker itself with QoS 2 and no retain. The PublishAsync task is not
    ''' awaited, so this returns before delivery; the Conectado check keeps MymqttServer, which only
    ''' Iniciar assigns, from being used before then.
    ''' </summary>
    Public Sub PublicarMqtt(ByVal topic As String, ByVal receiveBytes() As Byte)
        If Conectado = False Then Exit Sub
        Dim MqttMessage As New MqttApplicationMessageBuilder
        MqttMessage.WithTopic(topic)
        MqttMessage.WithPayload(receiveBytes)
        MqttMessage.WithExactlyOnceQoS()
        MqttMessage.WithRetainFlag(False)

        MymqttServer.PublishAsync(MqttMessage.Build)
    End Sub

    ''' <summary>
    ''' Returns False only when the file is missing; otherwise it checks every element anywhere in
    ''' the file by name and returns True.
    ''' </summary>
    Private Function cargarXml() As Boolean
        Dim file As New System.IO.FileInfo("C:\inetpub\wwwroot\App_Data\MQTT.xml")
        If file.Exists = True Then
            Using XmlR As XmlTextReader = New XmlTextReader("C:\inetpub\wwwroot\App_Data\MQTT.xml")
                ' With no resolver, no external DTD or entity that the file refers to is fetched
                ' while reading.
                XmlR.XmlResolver = Nothing
                While XmlR.Read
                    ' Read also stops on end tags, whose Name matches too; GetAttribute gives
                    ' Nothing there, so the Nothing and IsNumeric checks below skip them.
                    Select Case XmlR.Name
                        Case "Config"
                            Dim Val As String = XmlR.GetAttribute("Port")
                            Dim ValIp As String = XmlR.GetAttribute("ip")
                            If Not IsNothing(ValIp) Then
                                Ip = ValIp
                            End If
                            If Not IsNothing(Val) Then
                                If IsNumeric(Val) Then
                                    Port = CInt(Val)
                                End If
                            End If

                        Case "voice_command"
                            Dim index As String = XmlR.GetAttribute("Index")
                            Dim central As String = XmlR.GetAttribute("Central")
                            Dim topic As String = XmlR.GetAttribute("Topic")
                            If (Not IsNothing(topic) And
                                Not IsNothing(index) And
                                Not IsNothing(central)) Then
                                If IsNumeric(central) And IsNumeric(index) Then
                                    ' Example: Central="2" Index="15" gives 2015. A result above
                                    ' 32767 makes CShort throw, and a topic already added makes
                                    ' Add throw; both end in Iniciar's catch.
                                    Dim comando As Integer = CInt(central) * 1000 + CInt(index)
                                    VComando.Add(topic, CShort(comando))
                                End If
                            End If

                        Case "Sensores"
                            Dim Nombre As String = XmlR.GetAttribute("Nombre")
                            Dim Tipo As String = XmlR.GetAttribute("Tipo")
                            Dim Topic As String = XmlR.GetAttribute("Topic")

                            If IsNumeric(Tipo) And Not IsNothing(Nombre) And Not IsNothing(Topic) Then
                                SensorValue.Add(Topic, 0)
                            End If
                    End Select
                End While
            End Using

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Async Sub, so callers cannot await it; the outcome shows only through Conectado and
    ''' Frm.Txt_Add. Frm is stored first because the interceptors call back into it, and the file is
    ''' loaded before the options are built because Port comes from it.
    ''' </summary>
    Public Async Sub Iniciar(ByVal Formu As Form1)
        Try
            Frm = Formu
            If Conectado = True Then Exit Sub
            If cargarXml() = False Then
                Frm.Txt_Add("No MQTT CONFIG FILE")
                Exit Sub
            End If
            Dim mqttFactory As MqttFactory = New MqttFactory()
            MymqttServer = mqttFactory.CreateMqttServer
            Dim mqttServerOptions = New MqttServerOptionsBuilder().
            WithConnectionBacklog(100).
            WithDefaultEndpointPort(Port).
                WithSubscriptionInterceptor(
                Sub(context)
                    Frm.Txt_Add("MQTT NuevaSuscripcion " + context.TopicFilter.Topic)

                End Sub).
                    WithApplicationMessageInterceptor(
                Sub(msg)

                    Dim Value As String = MQTTnet.MqttApplicationMessageExtensions.ConvertPayloadToString(msg.ApplicationMessage)
                    Frm.Txt_Add("MQTT MessageReceived " + msg.ApplicationMessage.Topic + "-" + Value)
                    If SensorValue.ContainsKey(msg.ApplicationMessage.Topic) = True Then
                        ' Numeric text outside the Short range makes CShort throw inside the
                        ' interceptor; a non-numeric payload leaves the stored value unchanged.
                        If IsNumeric(Value) = True Then SensorValue.Item(msg.ApplicationMessage.Topic) = CShort(Value)
                    End If
                    ' A topic found in more than one dictionary is handled by each of them, in the
                    ' order sensor, voice command, gateway.
                    If VComando.ContainsKey(msg.ApplicationMessage.Topic) = True Then
                        Dim C As Integer = VComando.Item(msg.ApplicationMessage.Topic)
                        Dim Central As Integer = 0
                        ' Unpacks by repeated subtraction: 2015 gives Central 2 and C 15. An index
                        ' above 255 makes CByte throw below.
                        While C > 999
                            Central += 1
                            C -= 1000
                        End While
                        Frm.SelectComando(CByte(Central), CByte(C))
                    End If

                    If PasarelaMqtt.ContainsKey(msg.ApplicationMessage.Topic) = True Then
                        Dim e As GaldaroMqtt = PasarelaMqtt.Item(msg.ApplicationMessage.Topic)
                        Select Case e.Tipo
                            Case GaldaroMqtt.tipos.Circuito

                                If IsNumeric(Value) Then
                                    Dim valor As Integer = CInt(Value)
                                    If valor >= 0 And valor < 250 Then Frm.SetCircuit(CByte(valor), CByte(e.Central), CByte(e.Index))
                                End If
                            Case GaldaroMqtt.tipos.Comando
                                Frm.SelectComando(CByte(e.Central), CByte(e.Index))
                            Case GaldaroMqtt.tipos.Condicionado
                            Case GaldaroMqtt.tipos.Consigna
                                If IsNumeric(Value) Then
                                    Dim valor As Integer = CInt(Value)
                                    ' On a little-endian machine, GetBytes gives the four bytes of
                                    ' valor and ToInt16 reads the low two as a signed value, so
                                    ' 40000 reaches SetConsigna as -25536.
                                    If valor >= 0 And valor < 65000 Then Frm.SetConsigna(BitConverter.ToInt16(BitConverter.GetBytes(valor), 0), CByte(e.Central), CByte(e.Index))
                                End If
                            Case GaldaroMqtt.tipos.Escena
                                Frm.SelectScene(CByte(e.Central), CByte(e.Index))
                            Case GaldaroMqtt.tipos.FuncionEspecial
                                Frm.SelectUserFunction(CByte(e.Central), CByte(e.Index))
                        End Select
                    End If
                End Sub) _
            .Build

            ' Conectado is set only after the broker has started; any exception before that point
            ' leaves it False and logs the failure message.
            Await MymqttServer.StartAsync(mqttServerOptions)
            Conectado = True
            Frm.Txt_Add("MQQTT SERVER RUNNING")
        Catch ex As Exception
            Frm.Txt_Add("NO SE PUDO INICIAR MQTT")
        End Try

    End Sub

    Public Async Sub Cerrar()
        ' Needs a prior Iniciar, the only place MymqttServer is assigned. Resetting Conectado
        ' afterwards lets Iniciar build and start a new server.
        Await MymqttServer.StopAsync
        Conectado = False
    End Sub

End Module


''' <summary>
''' One gateway entry: the kind of action a topic triggers and the central and index it acts on.
''' Central and Index pass through CByte when dispatched, so only values from 0 to 255 work.
''' </summary>
Public Class GaldaroMqtt

    Sub New(ByVal Type As GaldaroMqtt.tipos,
            ByVal Ctr As Integer,
            ByVal Ind As Integer,
            ByVal top As String
            )
        Tipo = Type
        Central = Ctr
        Index = Ind
        Topic = top
    End Sub
    Public Tipo As tipos
    Public Topic As String
    Public Central As Integer
    Public Index As Integer
    Public Enum tipos
        Circuito
        Consigna
        Escena
        Comando
        FuncionEspecial
        Condicionado
    End Enum

End Class
