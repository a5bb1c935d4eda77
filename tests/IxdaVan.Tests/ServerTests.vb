Imports MQTTnet
Imports MQTTnet.Client
Imports MQTTnet.ManagedClient

''' <summary>
''' Form1 behind its licence check: the stand-ins (licence server, two centrals, the meters on the
''' serial line) started, then what Form1_Load runs after Licencia, and the UDP server that Timer1 opens.
''' </summary>
Public Class ServerFixture
    Implements IDisposable

    ''' <summary>
    ''' Field initializers run before the body of Sub New, so the licence server is up before any
    ''' file is written or Form1 is touched.
    ''' </summary>
    Public ReadOnly Licence As New StandIn("LicenseServer.exe", "http://127.0.0.1:8089/")
    Public ReadOnly Casa, Garaje, Meters As StandIn
    Public ReadOnly Frm As Form1
    ''' <summary>
    ''' The port is picked once, then written into MQTT.xml and used by Subscriber, so the broker
    ''' the form starts and this client agree.
    ''' </summary>
    Public ReadOnly MqttPort As Integer = FreeTcpPort()
    Public ReadOnly Subscriber As IManagedMqttClient = New MqttFactory().CreateManagedMqttClient()
    Public ReadOnly Received As New Collections.Concurrent.ConcurrentQueue(Of MqttApplicationMessage)

    ''' <summary>
    ''' The order matters: each file is written before the step that reads it. Inst.xml and the
    ''' central processes come before cargarXml, Push.txt and the key before AndroidDvLoad, the
    ''' meter files before ComAnalizador.Inicio, and MQTT.xml before MQTT.Iniciar.
    ''' </summary>
    Public Sub New()
        WriteFile(AppData & "Inst.xml",
            "<Instalacion><Central Nombre=""Casa"" IP=""127.0.0.4"" Puerto=""5000"" Key="""" Seguridad=""False"">" &
            "<Circuito Nombre=""Salon"" Tipo=""0"" topic=""casa/salon""/><Circuito Nombre=""Cocina"" Tipo=""0""/>" &
            "<Consigna Nombre=""Caldera"" Unidad=""C"" Max=""400"" Min=""0"" topic=""casa/caldera""/>" &
            "<Alarma Nombre=""Humo"" Sound=""2""/><Alarma Nombre=""Silenciosa"" Sound=""0""/>" &
            "<Condicionado Nombre=""Riego"" topic=""casa/riego""/><Escenas Nombre=""Noche"" topic=""casa/noche""/>" &
            "<UserFuncions Nombre=""Salir"" topic=""casa/salir""/><Comandos Nombre=""Abrir"" topic=""casa/abrir""/></Central>" &
            "<Central Nombre=""Garaje"" IP=""127.0.0.5"" Puerto=""5000"" Key=""ABCDEFGH"" Seguridad=""True"">" &
            "<Circuito Nombre=""Puerta"" Tipo=""12"" topic=""garaje/puerta""/><Comandos Nombre=""Cerrar"" topic=""garaje/cerrar""/></Central></Instalacion>")
        WriteFile(AppData & "MQTT.xml", "<MQTT><Config Port=""" & MqttPort & """/>" &
            "<voice_command Topic=""voz/cerrar"" Central=""1"" Index=""0""/><Sensores Nombre=""Ext"" Tipo=""1"" Topic=""sensor/ext""/></MQTT>")
        WriteFile(Log & "Push.txt", "token-movil-0001" & vbCrLf & "token-tablet-0002" & vbCrLf)
        WriteServiceAccount()
        ' StandIn's constructor blocks until the process prints READY, so both centrals are
        ' listening before cargarXml reads their addresses.
        Casa = New StandIn("Central.exe", "127.0.0.4 5000")
        Garaje = New StandIn("Central.exe", "127.0.0.5 5000 ABCDEFGH")
        ' an SDM120 as slave 1 (shedding Garaje over 1000 W) and a CIRCUTOR MINI as slave 2
        WriteFile(Log & "ConfigConModBus.cfg", String.Join(vbCrLf, {"2", "/dev/ttyUSB0", "9600", "None", "8", "1"}))
        WriteFile(Log & "Ana1.cfg", String.Join(vbCrLf, {"1000", "10", "01", "0"}))
        WriteFile(Log & "Ana2.cfg", String.Join(vbCrLf, {"5000", "10", "00", "1"}))
        Meters = New StandIn("Serial.exe", "/dev/ttyUSB0 1 2")
        Frm = IxdaVan.My.MyProject.Forms.Form1 ' the program's main form is the default instance
        ' The server timer stays off, and Timer1_Tick is invoked by hand below, so the tests
        ' decide when each step runs.
        Frm.TimServer.Enabled = False
        Frm.cargarXml()
        Frm.AndroidDvLoad()
        ComAnalizador.Inicio(Frm)
        CallPrivate(Frm, "MenuEnergia")
        CallPrivate(Frm, "ActualizarIp")
        MQTT.Iniciar(Frm)
        CallPrivate(Frm, "Timer1_Tick", Frm, EventArgs.Empty)
        ' The subscriber can only start after MQTT.Iniciar, because it connects to the broker on
        ' MqttPort.
        Subscriber.StartAsync(New ManagedMqttClientOptionsBuilder().WithClientOptions(
            New MqttClientOptionsBuilder().WithClientId("tests").WithTcpServer("127.0.0.1", MqttPort).Build()).Build()).Wait()
        AddHandler Subscriber.ApplicationMessageReceived, Sub(s, e) Received.Enqueue(e.ApplicationMessage)
        Subscriber.SubscribeAsync(New TopicFilterBuilder().WithTopic("#").Build()).Wait()
        ' Waiting for the form to log the "#" subscription means the broker holds it before any
        ' test publishes, so Received misses nothing.
        WaitFor(Function() Subscriber.IsConnected AndAlso Frm.TxtCom.Text.Contains("NuevaSuscripcion #"))
    End Sub

    ''' <summary>A service account file with a fresh key, where AndroidDvLoad looks for it.</summary>
    Private Shared Sub WriteServiceAccount()
        ' ReadToEnd runs before WaitForExit, so a full output pipe cannot stall openssl. Line
        ' breaks become a literal \n so the PEM fits inside the JSON string.
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("openssl", "genpkey -algorithm RSA -pkeyopt rsa_keygen_bits:2048") With {
            .RedirectStandardOutput = True, .UseShellExecute = False})
        Dim pem As String = p.StandardOutput.ReadToEnd().Replace(vbLf, "\n")
        p.WaitForExit()
        Dim installFolder As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)
        File.WriteAllText(installFolder & "\serviceAccountKey.json",
            "{""type"": ""service_account"", ""project_id"": ""galdaro"", ""private_key_id"": ""1"", ""private_key"": """ & pem &
            """, ""client_email"": ""server@galdaro.iam.gserviceaccount.com"", ""client_id"": ""1"", ""token_uri"": ""http://127.0.0.1:9/token""}")
    End Sub

    ''' <summary>
    ''' Each file in the FCM_OUTBOX folder is one push message. If the folder does not exist yet, an
    ''' empty array comes back, so counts start at zero.
    ''' </summary>
    Public Function Outbox() As String()
        Dim dir As String = Environment.GetEnvironmentVariable("FCM_OUTBOX")
        If Not Directory.Exists(dir) Then Return {}
        Return Directory.GetFiles(dir).Select(Function(f) File.ReadAllText(f)).ToArray()
    End Function

    Public Sub Publish(topic As String, payload As String)
        Subscriber.PublishAsync(New MqttApplicationMessageBuilder().WithTopic(topic).WithPayload(payload).Build()).Wait()
    End Sub

    ''' <summary>
    ''' The subscriber is stopped before Frm closes, then each child process is killed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Subscriber.StopAsync().Wait()
        If Not Frm.IsDisposed Then Frm.Close()
        Casa.Dispose()
        Garaje.Dispose()
        Meters.Dispose()
        Licence.Dispose()
    End Sub
End Class

<TestCaseOrderer("IxdaVan.Tests.ClosingLast", "IxdaVan.Tests")>
Partial Public Class ServerTests
    Implements IClassFixture(Of ServerFixture)

    ''' <summary>
    ''' xUnit builds a new ServerTests for every test but hands each the same fixture, so state such
    ''' as Received, Outbox files and StandIn lines carries from one test to the next.
    ''' </summary>
    Private ReadOnly F As ServerFixture

    Public Sub New(fixture As ServerFixture)
        F = fixture
    End Sub

    <Fact>
    Public Sub CargarXmlReadsCentralsAlarmsAndGatewayTopics()
        ' The names, IPs and alarms follow the order of the elements in Inst.xml.
        Assert.Equal({"Casa", "Garaje"}, F.Frm.Centrales.Select(Function(c) c.Name))
        Assert.Equal({"127.0.0.4", "127.0.0.5"}, F.Frm.IpDir)
        Assert.Equal({"Humo", "Silenciosa"}, F.Frm.Centrales(0).Alarmas.Select(Function(a) a.Nombre))
        ' Sound="2" in Inst.xml is expected to come back as alert1.
        Assert.Equal(Alarma.Sounds.alert1, F.Frm.Centrales(0).Alarmas(0).Sonido)
        Assert.True(F.Frm.Centrales(1).ConexionSegura)
        Dim puerta As GaldaroMqtt = MQTT.PasarelaMqtt("garaje/puerta")
        ' Central and Index count from zero: Garaje is the second Central, and Puerta is its first
        ' Circuito.
        Assert.Equal({GaldaroMqtt.tipos.Circuito, 1, 0}, {CInt(puerta.Tipo), puerta.Central, puerta.Index})
        Dim cerrar As GaldaroMqtt = MQTT.PasarelaMqtt("garaje/cerrar")
        Assert.Equal({GaldaroMqtt.tipos.Comando, 1, 0}, {CInt(cerrar.Tipo), cerrar.Central, cerrar.Index})
        ' The tokens are the lines of Push.txt, in file order, with the trailing blank line
        ' dropped.
        Assert.Equal({"token-movil-0001", "token-tablet-0002"}, ComFirebase.AndroidDv)
    End Sub

    <Fact>
    Public Sub AlarmIsAcknowledgedLoggedPushedAndPublished()
        ' ALARMA 1 names Humo, the first Alarma of Casa.
        F.Casa.Command("ALARMA 1")
        Assert.True(F.Casa.Saw("RX AlmOk 1"))
        Assert.True(WaitFor(Function() F.Frm.TxtAlarmas.Text.Contains("Humo -> Casa")))
        Assert.Contains("Alarma 1 -> Casa", F.Frm.TxtCom.Text)
        ' Two messages are expected, one for each token in Push.txt.
        Assert.True(WaitFor(Function() F.Outbox().Count(Function(m) m.Contains("title=Humo")) = 2))
        Assert.All(F.Outbox(), Sub(m) Assert.Contains("sound=alert1", m))
        Assert.True(WaitFor(Function() F.Received.Any(Function(m) m.Topic = "Alarma" AndAlso m.ConvertPayloadToString() = "Humo")))
    End Sub

    <Fact>
    Public Sub AlarmNamesAndSoundsDecideThePush()
        ' The count is taken first because the outbox still holds the two Humo pushes from the
        ' earlier test.
        Dim before As Integer = F.Outbox().Length
        F.Casa.Command("ALARMA 2")
        Assert.True(WaitFor(Function() F.Frm.TxtAlarmas.Text.Contains("Silenciosa -> Casa")))
        F.Casa.Command("ALARMA 9")
        Assert.True(WaitFor(Function() F.Frm.TxtAlarmas.Text.Contains("Alarma no identificada -> Casa")))
        Assert.True(F.Casa.Saw("RX AlmOk 9"))
        ' The pause gives any push time to land before the count is compared. Silenciosa has
        ' Sound="0" and alarm 9 matches no name, so neither should add a file.
        Thread.Sleep(500)
        Assert.Equal(before, F.Outbox().Length)
    End Sub

    <Fact>
    Public Sub TescomIsAnswered()
        F.Garaje.Command("TESCOM")
        Assert.True(F.Garaje.Saw("RX COMOK"))
    End Sub

    <Fact>
    Public Sub UserPacketIsAnsweredPublishedAndRelayedToTheOtherCentrals()
        ' Command empties Casa's lines first, so the check below sees only what came after this
        ' packet.
        F.Casa.Command("PACKET 7 1 2 3 4 5 6 7 8 9 10")
        Assert.True(F.Casa.Saw("RX UsePa 7"))
        Assert.True(F.Garaje.Saw("RX USEPA 1,1,2,3,4,5,6,7,8,9,10"))
        Assert.True(WaitFor(Function() F.Frm.TxtCom.Text.Contains("Paquete entregado Garaje")))
        ' A one-second check that the packet was not relayed back to the central that sent it.
        Assert.False(F.Casa.Saw("RX USEPA", 1))
        ' Byte 11 of the payload is expected to hold the packet number 7.
        Assert.True(WaitFor(Function() F.Received.Any(Function(m) m.Topic = "User Packet" AndAlso m.Payload(11) = 7)))
    End Sub

    ''' <summary>
    ''' Publish does not clear the StandIn lines, so each Saw here can also match output from
    ''' earlier steps of this test or earlier tests.
    ''' </summary>
    <Fact>
    Public Sub BrokerStoresSensorsAndDrivesTheCentrals()
        F.Publish("sensor/ext", "183")
        Assert.True(WaitFor(Function() MQTT.SensorValue("sensor/ext") = 183))
        F.Publish("casa/salon", "1")
        Assert.True(F.Casa.Saw("RX SVAL 1,2"))
        F.Publish("casa/caldera", "300")
        ' 300 is 0x012C, whose bytes 1 and 44 each appear one higher in the expected line.
        Assert.True(F.Casa.Saw("RX WCOW 1,2,45"))
        F.Publish("casa/caldera", "40000") ' above Short's range: both bytes sent
        ' 40000 is 0x9C40, whose bytes 156 and 64 likewise appear as 157 and 65.
        Assert.True(F.Casa.Saw("RX WCOW 1,157,65"))
        F.Publish("casa/noche", "")
        Assert.True(F.Casa.Saw("RX SSCE 1"))
        F.Publish("casa/salir", "")
        Assert.True(F.Casa.Saw("RX DOCOMAN 1"))
        F.Publish("garaje/cerrar", "")
        Assert.True(F.Garaje.Saw("RX COMANDO 1"))
        F.Publish("voz/cerrar", "ok")
        ' MQTT.xml maps voz/cerrar to Central 1 Index 0, the same command as garaje/cerrar, so
        ' Garaje should now show COMANDO 1 twice.
        Assert.True(WaitFor(Function() F.Garaje.Lines.Where(Function(l) l = "RX COMANDO 1").Count() = 2))
        Assert.True(WaitFor(Function() F.Frm.TxtCom.Text.Contains("Comando  Seleccionado, Central 1 Indice 0")))
    End Sub

    <Fact>
    Public Sub GatewayValuesOutOfBoundsAreNotSent()
        ' 250, a non-number and 65000 should all be dropped, and only 249 sent. Under the
        ' one-higher byte pattern above, 249 shows as 1,250, 250 would show as 1,251, and 65000
        ' (0xFDE8) would start 1,254.
        F.Publish("garaje/puerta", "250")
        F.Publish("garaje/puerta", "abierta")
        F.Publish("casa/caldera", "65000")
        F.Publish("garaje/puerta", "249")
        Assert.True(F.Garaje.Saw("RX SVAL 1,250"))
        Assert.False(F.Garaje.Lines.Any(Function(l) l.StartsWith("RX SVAL 1,251")))
        Assert.False(F.Casa.Lines.Any(Function(l) l.StartsWith("RX WCOW 1,254")))
    End Sub

    <Fact>
    Public Sub PublicarMqttReachesMosquittoSub()
        ' mosquitto_sub exits after one message (-C 1) or after 10 seconds (-W 10), so ReadToEnd
        ' below cannot hang.
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mosquitto_sub", "-h 127.0.0.1 -p " & F.MqttPort & " -t aviso -C 1 -W 10") With {
            .RedirectStandardOutput = True, .UseShellExecute = False})
        ' The publish waits until the form logs the new subscription, or the message could reach
        ' the broker before the client is subscribed.
        Assert.True(WaitFor(Function() F.Frm.TxtCom.Text.Contains("NuevaSuscripcion aviso")))
        MQTT.PublicarMqtt("aviso", Encoding.UTF8.GetBytes("hola"))
        Assert.Equal("hola", p.StandardOutput.ReadToEnd().Trim())
    End Sub

    <Fact>
    Public Sub ActualizarIpAndComprobarIpWriteInfoDat()
        Assert.Contains("LICENCIA NO VALIDA!!!", F.Frm.TxtCom.Text)
        CallPrivate(F.Frm, "ComprobarIp")
        Assert.Equal("127.0.0.1", F.Frm.LblIp.Text)
        CallPrivate(F.Frm, "ActualizarIp")
        Assert.Equal({"127.0.0.1", "-12"}, File.ReadAllLines(Log & "info.dat"))
    End Sub

    <Fact>
    Public Sub CreaHistoricoWritesTheCentralsAndMqttSensors()
        ' Sensor 1 is read back below as the second Sensor element, since ElementAt counts from
        ' zero.
        F.Casa.Command("SENSOR 1 215")
        F.Publish("sensor/ext", "99")
        Assert.True(WaitFor(Function() MQTT.SensorValue("sensor/ext") = 99))
        Assert.True(F.Frm.CreaHistorico())
        ' The file name is today's short date with slashes turned into dashes.
        Dim file As String = "C:\inetpub\wwwroot\historicos\" & Date.Today.ToShortDateString().Replace("/", "-") & ".xml"
        Dim doc As XDocument = XDocument.Load(file)
        Dim centrals = doc.Root.Elements("Historico").Last().Elements("Central").ToList()
        Assert.Equal({"127.0.0.4", "127.0.0.5", "255.255.255.1"}, centrals.Select(Function(c) c.Attribute("IP").Value))
        Assert.Equal("215", centrals(0).Elements("Sensor").ElementAt(1).Attribute("Value").Value)
        Assert.Equal("99", centrals(2).Elements("Sensor").First().Attribute("Value").Value)
    End Sub
End Class
