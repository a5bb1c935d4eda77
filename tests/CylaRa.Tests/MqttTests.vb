Imports MQTTnet
Imports MQTTnet.Client
Imports MQTTnet.ManagedClient
Imports MQTTnet.Server

''' <summary>
''' The broker stand-in, MQTT.xml and Inst's MQTT client started as IniCom starts them.
''' </summary>
Public Class MqttFixture
    Implements IDisposable

    ''' <summary>
    ''' The same port number is written into MQTT.xml and given to the broker and to Publisher, so
    ''' the client that IniciarMQTT starts and the publishing client reach one broker.
    ''' </summary>
    Public ReadOnly Port As Integer = FreeTcpPort()
    Public ReadOnly Broker As IMqttServer = New MqttFactory().CreateMqttServer()
    ''' <summary>
    ''' The broker's interceptors run on its own threads while the tests read these bags. Subscribed
    ''' takes each topic filter any client subscribes to. Intercepted takes "topic=payload" for each
    ''' message published.
    ''' </summary>
    Public ReadOnly Subscribed As New Collections.Concurrent.ConcurrentBag(Of String)
    Public ReadOnly Intercepted As New Collections.Concurrent.ConcurrentBag(Of String)
    ''' <summary>
    ''' Publisher sends the device side of the traffic: whatever it publishes reaches the MQTT
    ''' central as incoming values.
    ''' </summary>
    Public ReadOnly Publisher As IManagedMqttClient = New MqttFactory().CreateManagedMqttClient()

    Public Sub New()
        ' The file must exist before IniciarMQTT runs, because that is when it is read. It holds
        ' one element of each of the five kinds, each with its own topic, and the values the tests
        ' publish come from here: ON/OFF, si/no, go and the 0 to 300 range.
        WriteFile("C:\inetpub\wwwroot\App_Data\MQTT.xml",
            "<MQTT><Config ip=""127.0.0.1"" Port=""" & Port & """/>" &
            "<Circuito Nombre=""Luz"" Tipo=""0"" Topic=""casa/luz"" Value_0=""OFF"" Value_1=""ON""/>" &
            "<Sensores Nombre=""Temp"" Tipo=""1"" Topic=""casa/temp""/>" &
            "<Consigna Nombre=""Cons"" Unidad=""ºC"" Max=""300"" Min=""0"" Topic=""casa/cons""/>" &
            "<Condicionado Nombre=""Riego"" Topic=""casa/riego"" Value_0=""no"" Value_1=""si""/>" &
            "<UserFuncions Nombre=""Abrir"" Topic=""casa/abrir"" Value_1=""go""/></MQTT>")
        ' The interceptors are set in the options before the start, so no subscription or message
        ' made after the start is missed.
        Broker.StartAsync(New MqttServerOptionsBuilder().WithDefaultEndpointPort(Port).
            WithSubscriptionInterceptor(Sub(c) Subscribed.Add(c.TopicFilter.Topic)).
            WithApplicationMessageInterceptor(Sub(c) Intercepted.Add(c.ApplicationMessage.Topic & "=" & c.ApplicationMessage.ConvertPayloadToString())).
            Build()).Wait()
        ' Inst.Centrales is emptied so that the MQTT central is the only one in the list;
        ' IniciarMQTT is private and static on Inst, so it is reached through reflection.
        Inst.Centrales.Clear()
        CallPrivate("IniciarMQTT")
        Inst.Centrales.Add(Inst.MqttCentral)
        Publisher.StartAsync(New ManagedMqttClientOptionsBuilder().WithClientOptions(
            New MqttClientOptionsBuilder().WithClientId("test").WithTcpServer("127.0.0.1", Port).Build()).Build()).Wait()
        ' WaitFor's result is ignored here; if the client never subscribes or Publisher never
        ' connects within 10 s, the fixture is still built and the tests fail on their own waits.
        WaitFor(Function() Subscribed.Contains("casa/riego") AndAlso Publisher.IsConnected)
    End Sub

    ''' <summary>
    ''' The call only waits until the managed client accepts the message, not until the central has
    ''' handled it, so the tests poll for the effect.
    ''' </summary>
    Public Sub Publish(topic As String, payload As String)
        Publisher.PublishAsync(New MqttApplicationMessageBuilder().WithTopic(topic).WithPayload(payload).Build()).Wait()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Publisher is stopped before the broker it is connected to.
        Publisher.StopAsync().Wait()
        Broker.StopAsync().Wait()
    End Sub
End Class

Public Class MqttTests
    Implements IClassFixture(Of MqttFixture)

    Private ReadOnly F As MqttFixture
    Private ReadOnly Central As ClsCentral

    Public Sub New(fixture As MqttFixture)
        F = fixture
        ' xUnit hands every test of this class the same fixture, so Central is the one MQTT
        ' central that the fixture added to Inst.Centrales.
        Central = Inst.MqttCentral
    End Sub

    <Fact>
    Public Sub LoadsMqttXmlIntoTheMqttCentral()
        Assert.Equal(ClsCentral.Tipos.MQTT, Central.Tipo)
        Assert.Equal("127.0.0.1", Inst.MqttIp)
        Assert.Equal(F.Port, Inst.MqttPort)
        ' MQTT.xml has exactly one Circuito element, so the name list must be exactly {"Luz"}.
        Assert.Equal({"Luz"}, Central.Circuitos.Select(Function(c) c.Nombre))
        Assert.Equal(300, Central.Consignas(0).Maximo)
        ' Element finds the element by its topic; Valores(1) comes from the Value_1 attribute of
        ' the UserFuncions entry.
        Assert.Equal("go", Inst.Element("casa/abrir").Valores(1))
    End Sub

    <Fact>
    Public Sub IncomingMessagesUpdateTheElements()
        ' ON is Value_1 of the Luz entry, so the circuit's Valor becomes 1.
        F.Publish("casa/luz", "ON")
        F.Publish("casa/temp", "215")
        F.Publish("casa/cons", "250")
        F.Publish("casa/riego", "si")
        ' All four values are checked in one condition, since the messages may be handled in any
        ' timing up to the 10 s limit.
        Assert.True(WaitFor(Function() Central.Circuitos(0).Valor = 1 AndAlso Central.Sensores(0).Val = 215 AndAlso
                                       Central.Consignas(0).Valor = 250 AndAlso Central.Condicionados(0).Valor))
        ' The sensor keeps the raw 215 in Val and reports it in tenths: 215 gives 21.5.
        Assert.Equal(21.5, Central.Sensores(0).Valor)
        ' a value name that is not in the map and is not a number changes nothing
        F.Publish("casa/luz", "DIM")
        ' 900 is above Max="300" in MQTT.xml, so the consigna stays at 250.
        F.Publish("casa/cons", "900")
        F.Publish("casa/riego", "no")
        ' Only the last message is waited on, and the two before it are then checked; the test
        ' relies on messages from one publisher being handled in the order they were sent.
        Assert.True(WaitFor(Function() Not Central.Condicionados(0).Valor))
        Assert.Equal(1, Central.Circuitos(0).Valor)
        Assert.Equal(250, Central.Consignas(0).Valor)
    End Sub

    ''' <summary>Idle past its read timeout (half the keep-alive period), the client pings and keeps its connection.</summary>
    <Fact>
    Public Sub IdleClientKeepsItsConnection()
        ' Each new subscription after a reconnect adds to Subscribed, so an unchanged count after
        ' the sleep shows that the connection never dropped.
        Dim subscriptions As Integer = F.Subscribed.Count
        Thread.Sleep(22000) ' a dropped connection is made again, and subscribed again, 5 s after the drop
        Assert.Equal(subscriptions, F.Subscribed.Count)
    End Sub

    <Fact>
    Public Sub SetCircuitPublishesTheMappedValueToMosquittoSub()
        ' -C 1 makes mosquitto_sub exit after one message, -R skips retained messages, and -W 10
        ' ends it after 10 s if nothing arrives.
        Dim psi As New Diagnostics.ProcessStartInfo("mosquitto_sub", "-h 127.0.0.1 -p " & F.Port & " -t casa/luz -C 1 -R -W 10") With {
            .RedirectStandardOutput = True, .UseShellExecute = False}
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(psi)
        ' Two subscriptions to casa/luz, the client's own and mosquitto_sub's, show that the
        ' subscriber is listening before anything is published.
        Assert.True(WaitFor(Function() F.Subscribed.Where(Function(t) t = "casa/luz").Count() >= 2))
        ' Setting the first circuit to 0 makes the client publish the Value_0 text of its entry,
        ' OFF.
        Inst.SetCircuit(0, Central.Index, 0)
        ' ReadToEnd returns only when mosquitto_sub exits, after its one message or its 10 s
        ' limit.
        Assert.Equal("OFF", p.StandardOutput.ReadToEnd().Trim())
        Assert.Equal(0, Central.Circuitos(0).Valor)
        ' Intercepted shows that the message passed through the broker with the mapped payload.
        Assert.Contains("casa/luz=OFF", F.Intercepted)
    End Sub

    <Fact>
    Public Sub ConsignaAndCondicionadoPublishTheirValues()
        ' -v prints each message as "topic payload", and -C 3 exits after the three messages that
        ' the calls below publish.
        Dim psi As New Diagnostics.ProcessStartInfo("mosquitto_sub", "-h 127.0.0.1 -p " & F.Port & " -t casa/# -v -R -C 3 -W 10") With {
            .RedirectStandardOutput = True, .UseShellExecute = False}
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(psi)
        Assert.True(WaitFor(Function() F.Subscribed.Contains("casa/#")))
        Inst.SetConsigna(120, Central.Index, 0)
        Inst.EditCondicionado(True, Central.Index, 0)
        Inst.SelectUserFunction(Central.Index, 0)
        ' The expected order of the lines is the order of the three calls: consigna, condicionado,
        ' user function.
        Dim lines As String() = p.StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal({"casa/cons 120", "casa/riego si", "casa/abrir go"}, lines)
        Assert.Equal(120, Central.Consignas(0).Valor)
    End Sub
End Class
