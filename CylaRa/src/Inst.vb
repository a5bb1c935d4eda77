Imports System.Timers
Imports System.IO
Imports System.Xml
Imports MQTTnet
Imports MQTTnet.Client
Imports System.Text
Imports MQTTnet.Server
Imports MQTTnet.ManagedClient
Imports MQTTnet.Packets
Imports System.Net.Sockets
Imports System.Net


''' <summary>
''' Keeps the in-memory model of every configured central in Centrales and drives two transports: a
''' UDP socket for centrals of type Tipos.GaldaRo and a managed MQTT client for one MQTT-backed
''' central. IniCom must run before anything else. It checks a dated file, reads the account state,
''' loads the XML configuration, binds the receive socket, then starts the receive thread, the 100
''' ms poll timer and the MQTT client. The poll, the receive thread and the public
''' Set/Read/Write/Select methods all address centrals and elements by list position. Replies come
''' back either through UdpDataIn or through incoming MQTT messages. The module also loads and saves
''' encrypted user records with per-user permission flags.
''' </summary>
Public Module Inst
    ''' <summary>
    ''' The position of a central in this list is the central number every public method takes. Each
    ''' child element is also built with Centrales.Count - 1 as its central index, so reordering or
    ''' removing entries breaks that link.
    ''' </summary>
    Public Centrales As New List(Of ClsCentral)
    ''' <summary>
    ''' Built by cargarMQTTXml from the Config node. IniCom appends it after the XML centrals, so
    ''' the index it was created with (Centrales.Count at that moment) matches its list position
    ''' only if nothing else is added first.
    ''' </summary>
    Public MqttCentral As ClsCentral
    ''' <summary>
    ''' Keyed by MQTT topic and shared by WriteElementMqtt (outgoing), MessageReceived (incoming)
    ''' and Connected (subscriptions). Dictionary.Add throws if two configured elements share a
    ''' topic.
    ''' </summary>
    Public Element As New Dictionary(Of String, MQTTElement)
    ''' <summary>
    ''' A single socket bound to PortRead. ServerSendData sends polls through it, and
    ''' serverReadThread blocks on it for every reply.
    ''' </summary>
    Private udpClient As UdpClient
    Private TimEnvio As Timers.Timer
    ''' <summary>
    ''' Local receive port. conectar moves it up by one after each failed bind and wraps it inside
    ''' 16000..16100; serverReadThread also uses it for its endpoint.
    ''' </summary>
    Private PortRead As Integer = 16000
    ''' <summary>
    ''' The port most recently returned by ClsUdpSend.Iniciar. Every read of GetUdp asks for this
    ''' value plus one, so each request/response exchange gets a fresh sender.
    ''' </summary>
    Private UdpSendPort As Integer = 21100
    ''' <summary>
    ''' The two lists are built lazily on first read and never reset by this module, even when
    ''' cargarXml reloads Centrales.
    ''' </summary>
    Private CircuitosDisponibles As List(Of ClsCircuito.TiposCircuitos)
    Private SensoresDisponibles As List(Of ClsSensor.Tipos)
    Private Conectado As Boolean = False
    Private MQTTConectado As Boolean = False
    ''' <summary>
    ''' Tick counter for the poll timer. It starts at TimLostPacket, so the very first timer tick
    ''' sends a poll at once.
    ''' </summary>
    Private TimPacket As Byte = TimLostPacket
    ''' <summary>
    ''' After a matching packet arrives, the counter is set to TimLostPacket - PackWait = 27. The
    ''' next poll then goes out 3 ticks (about 300 ms) later instead of 30.
    ''' </summary>
    Private Const PackWait As Byte = 3
    ''' <summary>
    ''' Round-robin cursor: ComandoSend picks the poll keyword (0..4), and CentralCom picks the
    ''' central that receives it.
    ''' </summary>
    Private ComandoSend As Byte = 0
    Private CentralCom As Byte = 0
    ''' <summary>
    ''' Read from the second line of the info file in IniCom; it stays -1 until then. CargarUsuarios
    ''' uses it to cap how many users are loaded.
    ''' </summary>
    Public EstadoCuenta As Integer = -1
    Public MqttIp As String = "192.168.1.134"
    Public MqttPort As Integer = 1884
    Public Usuarios As New HashSet(Of ClsUser)
    ''' <summary>
    ''' Last-write time of the info file when PublicIp last read it. Starting one year back makes
    ''' the first PublicIp call read the file.
    ''' </summary>
    Private FechaFile As Date = Date.Now.AddYears(-1)
    Private IpPublica As String
    ''' <summary>
    ''' Every line of the user file is passed through ClsEncriptar with Key.
    ''' </summary>
    Private Const Ruta As String = "C:\Users\Public\Documents\log\kst.dat"
    Private Const Key As String = "Mi2016KEY"

    Private factory As MqttFactory = New MqttFactory()
    ''' <summary>
    ''' Created when the module is first used. IniciarMQTT later attaches handlers and starts the
    ''' client, and Finalizar stops it only when the application ends.
    ''' </summary>
    Private mqttClient As IManagedMqttClient = factory.CreateManagedMqttClient()
    Private options As ManagedMqttClientOptionsBuilder = New ManagedMqttClientOptionsBuilder()
    ''' <summary>
    ''' 30 ticks of 100 ms means a poll goes out about every 3 seconds when no reply arrives.
    ''' </summary>
    Private Const TimLostPacket As Byte = 30

#Region "Encriptar"

    ''' <summary>
    ''' Enc and Des share one fixed key string, which differs from Key. Text encrypted with one
    ''' cannot be decrypted with the other.
    ''' </summary>
    Public Function Enc(ByVal val As String) As String
        Return ClsEncriptar.Encrypt(val, "Mi2016KEY@1")
    End Function

    Public Function Des(ByVal val As String) As String
        Return ClsEncriptar.Decrypt(val, "Mi2016KEY@1")
    End Function

#End Region

    Public ReadOnly Property Circuitos_Disponibles As List(Of ClsCircuito.TiposCircuitos)
        Get
            ' Built once from the visible circuits of all centrals loaded at first access. Types
            ' are deduplicated and kept in first-seen order. For example, visible circuits of
            ' types 2, 5, 2 give [2, 5].
            If IsNothing(CircuitosDisponibles) Then
                CircuitosDisponibles = New List(Of ClsCircuito.TiposCircuitos)
                For Each c As ClsCentral In Centrales
                    For Each cir As ClsCircuito In c.Circuitos
                        If cir.Visible Then
                            If Not CircuitosDisponibles.Contains(cir.Tipo) Then CircuitosDisponibles.Add(cir.Tipo)
                        End If
                    Next
                Next
                Return CircuitosDisponibles
            Else
                Return CircuitosDisponibles
            End If
        End Get
    End Property

    Public ReadOnly Property Sensores_Disponibles As List(Of ClsSensor.Tipos)
        Get
            ' Unlike circuits, sensors have no visibility filter: every sensor type of every
            ' loaded central is collected once.
            If IsNothing(SensoresDisponibles) Then
                SensoresDisponibles = New List(Of ClsSensor.Tipos)
                For Each c As ClsCentral In Centrales
                    For Each cir As ClsSensor In c.Sensores
                        If Not SensoresDisponibles.Contains(cir.Tipo) Then SensoresDisponibles.Add(cir.Tipo)
                    Next
                Next
                Return SensoresDisponibles
            Else
                Return SensoresDisponibles
            End If
        End Get
    End Property

    ''' <summary>
    ''' Streams the installation XML. Each child node (Circuito, Sensores, Consigna, etc.) is
    ''' attached to the last Central added, so node order matters. A child placed before any
    ''' accepted Central would index Item(-1) and throw. Children of a Central whose attributes fail
    ''' validation attach to the previous central.
    ''' </summary>
    Private Sub cargarXml()
        Centrales.Clear()
        If New FileInfo("C:\inetpub\wwwroot\App_Data\inst.xml").Exists Then
            Using reader As XmlTextReader = New XmlTextReader("C:\inetpub\wwwroot\App_Data\inst.xml") 'Load the reader 
                Do While (reader.Read())
                    ' reader.Name also matches end tags and GetAttribute returns Nothing on them.
                    ' The null checks below are therefore what stop a closing tag from creating a
                    ' second element.
                    Select Case reader.Name
                        Case "Central"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim port As String = reader.GetAttribute("Puerto")
                            Dim Key = reader.GetAttribute("Key")
                            Dim seg As String = reader.GetAttribute("Seguridad")
                            Dim Ipaddr As String = reader.GetAttribute("IP")
                            ' Nombre, IP and Seguridad must be present and Puerto must be numeric;
                            ' Key may be missing. The new central's index is Centrales.Count,
                            ' which becomes its list position.
                            If Not IsNothing(nombre) And IsNumeric(port) And Not IsNothing(Ipaddr) And Not IsNothing(seg) Then
                                Dim C As New ClsCentral(nombre, Ipaddr, port, Key, seg, Centrales.Count)
                                Centrales.Add(C)
                            End If
                        Case "Circuito"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim tip As String = reader.GetAttribute("Tipo")
                            ' The element's own index is the current size of that list in the
                            ' parent central. It is therefore its position there, which SetCircuit
                            ' and the other methods later use as Index.
                            If IsNumeric(tip) And Not IsNothing(nombre) Then Centrales.Item(Centrales.Count - 1).Circuitos.Add(New ClsCircuito(nombre, tip, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).Circuitos.Count))
                        Case "Sensores"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim tip As String = reader.GetAttribute("Tipo")
                            If IsNumeric(tip) And Not IsNothing(nombre) Then Centrales.Item(Centrales.Count - 1).Sensores.Add(New ClsSensor(nombre, tip, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).Sensores.Count))
                        Case "Consigna"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim unidad As String = reader.GetAttribute("Unidad")
                            Dim max As String = reader.GetAttribute("Max")
                            Dim min As String = reader.GetAttribute("Min")
                            Dim img As String = reader.GetAttribute("Image")
                            ' Max and Min must both be numeric. An Image value is kept only when
                            ' it is longer than 5 characters; shorter or missing values leave the
                            ' default.
                            If IsNumeric(max) And IsNumeric(min) And Not IsNothing(nombre) Then
                                Dim cons As New ClsConsigna(nombre, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).Consignas.Count)
                                cons.Maximo = max
                                cons.Minimo = min
                                cons.Unidad = unidad
                                If Not IsNothing(img) AndAlso img.Length > 5 Then cons.Image = img
                                Centrales.Item(Centrales.Count - 1).Consignas.Add(cons)
                            End If
                        Case "Alarma"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            If Not IsNothing(nombre) Then Centrales.Item(Centrales.Count - 1).Alarmas.Add(New ClsAlarma(nombre, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).Alarmas.Count))
                        Case "Condicionado"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            If Not IsNothing(nombre) Then Centrales.Item(Centrales.Count - 1).Condicionados.Add(New ClsCondicionado(nombre, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).Condicionados.Count))
                        Case "Escenas"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim img As String = reader.GetAttribute("Image")
                            If Not IsNothing(nombre) Then
                                Dim esce As New ClsEscena(nombre, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).Escenas.Count)
                                If Not IsNothing(img) Then
                                    If img.Length > 5 Then esce.Image = img
                                End If
                                Centrales.Item(Centrales.Count - 1).Escenas.Add(esce)
                            End If
                        ' User functions and commands reuse ClsEscena and follow the same
                        ' Nombre/Image rules as scenes, each indexed inside its own list.
                        Case "UserFuncions"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim img As String = reader.GetAttribute("Image")
                            If Not IsNothing(nombre) Then
                                Dim escen As New ClsEscena(nombre, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).UserFuncions.Count)
                                If Not IsNothing(img) Then
                                    If img.Length > 5 Then escen.Image = img
                                End If
                                Centrales.Item(Centrales.Count - 1).UserFuncions.Add(escen)
                            End If
                        Case "Comandos"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim img As String = reader.GetAttribute("Image")
                            If Not IsNothing(nombre) Then
                                Dim escene As New ClsEscena(nombre, Centrales.Count - 1, Centrales.Item(Centrales.Count - 1).Comandos.Count)
                                If Not IsNothing(img) Then
                                    If img.Length > 5 Then
                                        escene.Image = img
                                    End If
                                End If
                                Centrales.Item(Centrales.Count - 1).Comandos.Add(escene)
                            End If
                    End Select

                Loop
            End Using
        Else
            ' A missing file leaves Centrales empty and Conectado False.
            Conectado = False
        End If
    End Sub

    ''' <summary>
    ''' Makes up to 3 attempts, 150 ms apart. Each reads the first line of the date file, decrypts
    ''' it and parses it with CDate. The result is True while today is at most two days after the
    ''' stored date: a stored 10th passes through the 12th and fails on the 13th. A missing file, an
    ''' empty decryption or an unparsable date counts as False for that attempt.
    ''' </summary>
    Private Function Licen() As Boolean
        Dim valida As Boolean = False
        For i As Integer = 0 To 2
            Try
                If New FileInfo("C:\Users\Public\Documents\log\dt.dte").Exists Then
                    Dim d As Date
                    d = New Date()
                    Dim sr As New StreamReader("C:\Users\Public\Documents\log\dt.dte")
                    Using sr
                        d = CDate(ClsEncriptar.Decrypt(sr.ReadLine(), "Mi2016KEY@1"))
                        sr.Close()
                    End Using
                    If Date.Compare(Date.Today, d.AddDays(2)) > 0 Then
                        valida = False
                    Else
                        valida = True
                    End If
                End If
            Catch ex As Exception
                valida = False
            End Try
            If valida Then Return True
            Threading.Thread.Sleep(150)
        Next
        Return False
    End Function

    ''' <summary>
    ''' The full setup runs only while Conectado is False, so a second call skips it. The MQTT block
    ''' below runs on any call until MQTTConectado is set.
    ''' </summary>
    Public Sub IniCom()
        If Not Conectado Then
            Centrales.Clear()
            If Not Licen() Then Return
            Dim Terminado As Boolean = False
            ' Retries without a pause or a limit until the info file opens and its second line
            ' converts to Integer; the first line is skipped here and read by PublicIp.
            While Not Terminado
                Try
                    Dim sr As StreamReader = New StreamReader("C:\Users\Public\Documents\log\info.dat")
                    sr.ReadLine()
                    EstadoCuenta = sr.ReadLine()
                    sr.Close()
                    Terminado = True
                Catch ex As Exception
                    Terminado = False
                End Try

            End While
            ' If Finalizar(False) ran earlier, MQTTConectado is still True and the MQTT central
            ' would otherwise be lost when Centrales is cleared and reloaded.
            cargarXml()
            ' After Finalizar(False) the MQTT client stays connected, so its central is added back here.
            If MQTTConectado And Not IsNothing(MqttCentral) Then Centrales.Add(MqttCentral)
            ' Each failed bind advances PortRead, so this loop walks through the port range until
            ' one binds.
            While Not Conectado
                Conectado = conectar()
            End While
            ' The receive thread loops while Conectado is True, so it must start only after the
            ' socket exists and the flag is set. SetTimer then begins polling through the same
            ' socket.
            Dim myThread = New Threading.Thread(AddressOf serverReadThread)
            myThread.Start()
            SetTimer()
        End If
        If Licen() Then
            If Not MQTTConectado Then
                If Not mqttClient.IsConnected Then
                    If Not IsNothing(MqttCentral) Then
                        ' cargarMQTTXml builds a new MqttCentral, so the old instance is removed
                        ' first and the new one appended afterwards. This keeps exactly one MQTT
                        ' central in the list.
                        If Centrales.Contains(MqttCentral) Then Centrales.Remove(MqttCentral)
                    End If
                    IniciarMQTT()
                    If Not IsNothing(MqttCentral) Then Centrales.Add(MqttCentral)
                End If
                ' The flag is set even when no MQTT config file was found. Later IniCom calls
                ' therefore skip this block until Finalizar(True) clears it.
                MQTTConectado = True
            End If
            InstAirZone.Inicio()
        End If
    End Sub

    ''' <summary>
    ''' Tries to bind the receive socket to PortRead. On failure it steps the port for the next try:
    ''' 16050 becomes 16051, and 16100 becomes 16101, which exceeds the limit and wraps to 16000.
    ''' </summary>
    Private Function conectar() As Boolean
        Try
            udpClient = New UdpClient(PortRead)
            Return True
        Catch ex As Exception
            PortRead = PortRead + 1
            If PortRead > 16100 Then PortRead = 16000
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clearing Conectado first makes serverReadThread leave its loop. Closing the socket unblocks
    ''' its pending Receive, which throws and is caught there. The timer is stopped before the
    ''' 4-second pause so no new poll starts. AppEnd decides whether the MQTT client is also
    ''' stopped. On an exception the whole sequence repeats, up to 5 failures with 3 seconds between
    ''' them.
    ''' </summary>
    Public Sub Finalizar(AppEnd)
        Dim terminado As Boolean = False
        Dim count As Integer = 0
        While Not terminado
            Try
                Conectado = False
                If Not IsNothing(TimEnvio) Then
                    TimEnvio.Enabled = False
                    TimEnvio.Dispose()
                End If
                Threading.Thread.Sleep(4000)
                If Not IsNothing(udpClient) Then udpClient.Close()
                If mqttClient.IsConnected And AppEnd Then
                    MqttFinalizar()
                    MQTTConectado = False
                End If
            Catch ex As Exception
                count += 1
                If count > 4 Then Exit While
                Threading.Thread.Sleep(3000)
                Continue While
            End Try
            Exit While
        End While
    End Sub

    ''' <summary>
    ''' Sends one poll keyword to the central at CentralCom and skips centrals of any other type.
    ''' Connect sets the socket's default remote, so Send needs no endpoint. The Finally block
    ''' advances the cursor even when the send throws, so a failing central cannot stall the
    ''' rotation.
    ''' </summary>
    Private Sub ServerSendData()
        Try
            If Not Conectado Then Exit Sub
            Dim cen As ClsCentral = Centrales.Item(CentralCom)
            If cen.Tipo = ClsCentral.Tipos.GaldaRo Then
                udpClient.Connect(cen.Ip, cen.Port)
                Dim dat() As Byte

                Select Case ComandoSend
                    Case 0
                        dat = cen.CompletarTrama("EESE")
                    Case 1
                        dat = cen.CompletarTrama("VACT")
                    Case 2
                        dat = cen.CompletarTrama("ALRM")
                    Case 3
                        dat = cen.CompletarTrama("CONENABLE")
                    Case 4
                        dat = cen.CompletarTrama("SETPOINT")
                    Case Else
                        dat = cen.CompletarTrama("EESE")
                End Select
                udpClient.Send(dat, dat.Length)
            End If
        Catch ex As Exception
        Finally
            IndiceCom()
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the next central. When the end of the list is passed, or the next central is not of
    ''' the UDP type, it restarts at 0 with the next keyword. With [UDP, UDP, MQTT], centrals 0 and
    ''' 1 get keyword 0, then both get keyword 1, and so on. Only the run of UDP centrals starting
    ''' at index 0 is polled.
    ''' </summary>
    Private Sub IndiceCom()
        CentralCom += 1
        If CentralCom >= Centrales.Count Then
            IniciarIndice()
            Exit Sub
        End If
        If Not Centrales.Item(CentralCom).Tipo = ClsCentral.Tipos.GaldaRo Then
            IniciarIndice()
            Exit Sub
        End If
    End Sub

    Private Sub IniciarIndice()
        CentralCom = 0
        ComandoSend += 1
        ' The keyword index cycles 0, 1, 2, 3, 4, 0, one step per full pass over the polled
        ' centrals.
        If ComandoSend > 4 Then
            ComandoSend = 0
        End If
    End Sub

    ''' <summary>
    ''' Runs on its own thread. Receive blocks and fills RemoteIpEndPoint with the sender. The
    ''' packet goes to the first central whose configured IP matches that address as text. Packets
    ''' from unknown addresses are dropped and do not reset the poll counter. Every exception is
    ''' swallowed, and the loop continues while Conectado is True.
    ''' </summary>
    Sub serverReadThread()
        While Conectado
            Try
                Dim RemoteIpEndPoint As New IPEndPoint(IPAddress.Any, PortRead)
                Dim receivedBytes As Byte() = udpClient.Receive(RemoteIpEndPoint)
                For Each c As ClsCentral In Centrales
                    If c.Ip = RemoteIpEndPoint.Address.ToString Then
                        c.UdpDataIn(receivedBytes)
                        ' A reply restarts the poll wait at 27 of 30 ticks, so the next poll
                        ' follows shortly after each answer.
                        TimPacket = TimLostPacket - PackWait
                        Exit For
                    End If
                Next
            Catch ex As Exception
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Raised on a thread-pool thread every 100 ms. Starting from 27 after a reply, ticks bring the
    ''' counter to 28, 29 and 30, and the third tick resets it to 0 and sends.
    ''' </summary>
    Private Sub TimSend(source As Object, e As ElapsedEventArgs)
        TimPacket += 1
        If TimPacket >= TimLostPacket Then
            TimPacket = 0
            ServerSendData()
        End If
    End Sub

    Private Sub SetTimer()
        TimEnvio = New System.Timers.Timer(100)
        AddHandler TimEnvio.Elapsed, AddressOf TimSend
        TimEnvio.AutoReset = True
        TimEnvio.Enabled = True
    End Sub

    ''' <summary>
    ''' These bounds checks take Byte arguments, so values are never negative. AndAlso ensures
    ''' Item(Central) is read only after the central index has been checked.
    ''' </summary>
    Public Function CircuitExit(ByVal Central As Byte, ByVal Index As Byte) As Boolean
        If Centrales.Count > Central AndAlso Index < Centrales.Item(Central).Circuitos.Count Then Return True Else Return False
    End Function

    Public Function ConsignaExist(ByVal Central As Byte, ByVal Index As Byte) As Boolean
        If Centrales.Count > Central AndAlso Index < Centrales.Item(Central).Consignas.Count Then Return True Else Return False
    End Function

    Public Function EscenaExist(ByVal Central As Byte, ByVal Index As Byte) As Boolean
        If Centrales.Count > Central AndAlso Index < Centrales.Item(Central).Escenas.Count Then Return True Else Return False
    End Function

    Public Function AlarmExist(ByVal Central As Byte, ByVal Index As Byte) As Boolean
        If Centrales.Count > Central AndAlso Index < Centrales.Item(Central).Alarmas.Count Then Return True Else Return False
    End Function

    ''' <summary>
    ''' Turns a numeric value into the payload. Values below &amp;HF0 that have an entry in the
    ''' element's Valores map use the mapped text; all others are sent as decimal text. With Valores
    ''' {1:"ON"}, 1 gives "ON", 5 gives "5" and 250 gives "250". The message is published retained
    ''' with exactly-once QoS and is not awaited, so True means queued, not delivered. An unknown
    ''' topic returns False and callers keep their local value.
    ''' </summary>
    Private Function WriteElementMqtt(topic As String, val As Integer) As Boolean
        If Element.ContainsKey(topic) Then
            Dim ele As MQTTElement = Element.Item(topic)
            Dim v As String
            If val < &HF0 Then
                If ele.Valores.ContainsKey(val) Then
                    v = ele.Valores.Item(val)
                Else
                    v = val
                End If

            Else
                v = val
            End If
            Dim message = New MqttApplicationMessageBuilder().WithTopic(topic).WithPayload(v).WithExactlyOnceQoS().WithRetainFlag(True).Build()
            mqttClient.PublishAsync(message)
            Return True
        Else
            Return False
        End If
    End Function

    ' Para Establecer una consigna la central debe estar conectada a la central
    Public Sub SetConsigna(ByVal valor As Short, ByVal CentralNumber As Byte, ByVal Index As Byte)
        ' For UDP centrals the reply is matched by prefix. A match is fed to UdpDataIn, the same
        ' path polled replies take, so the model updates from the central's own answer.
        If ConsignaExist(CentralNumber, Index) Then
            Dim cen As ClsCentral = Centrales.Item(CentralNumber)
            Select Case cen.Tipo
                Case ClsCentral.Tipos.GaldaRo
                    Dim Trama() As Byte = {&H57, &H43, &H4F, &H57, Index + 1, 0, 0}
                    ' Splits the Short into its high and low byte, and each travels one higher
                    ' unless it is already 255. For 300 (&H012C), the high byte 1 becomes 2 and
                    ' the low byte 44 becomes 45. For -1, both bytes are 255 and stay 255.
                    Dim reduzco As Integer = valor And &HFF00
                    reduzco >>= 8
                    Trama(5) = reduzco

                    If Trama(5) < &HFF Then Trama(5) += 1
                    Trama(6) = valor And &HFF
                    If Trama(6) < &HFF Then Trama(6) += 1
                    Trama = cen.CompletarTrama(Trama)
                    ' Every read of GetUdp opens a sender on a new port. The poll timer is
                    ' disabled around the blocking exchange so TimSend cannot push a poll through
                    ' in the middle of it. SendTrama's return value is treated as the reply bytes.
                    Dim udsend As ClsUdpSend = GetUdp
                    TimEnvio.Enabled = False
                    Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                    TimEnvio.Enabled = True
                    If System.Text.Encoding.ASCII.GetString(dat).StartsWith("SEPOI") Then
                        cen.UdpDataIn(dat)
                    End If
                Case ClsCentral.Tipos.MQTT
                    ' For MQTT the local value is set as soon as the publish is queued, without
                    ' waiting for the broker or the device to echo it.
                    If WriteElementMqtt(cen.Consignas.Item(Index).Topic, valor) Then cen.Consignas.Item(Index).Valor = valor

            End Select
        End If

    End Sub

    ''' <summary>
    ''' The circuit value is sent one higher: 0 goes as 1 and 1 as 2. A val of 255 would overflow
    ''' the Byte slot and throw.
    ''' </summary>
    Public Sub SetCircuit(ByVal val As Byte, ByVal CentralNumber As Byte, ByVal Index As Byte)
        If CircuitExit(CentralNumber, Index) Then
            Dim cen As ClsCentral = Centrales.Item(CentralNumber)
            Select Case cen.Tipo
                Case ClsCentral.Tipos.GaldaRo
                    Dim Trama() As Byte = {&H53, &H56, &H41, &H4C, Index + 1, 0}
                    Trama(5) = val + 1
                    Trama = cen.CompletarTrama(Trama)
                    Dim udsend As ClsUdpSend = GetUdp
                    TimEnvio.Enabled = False
                    Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                    TimEnvio.Enabled = True
                    If System.Text.Encoding.ASCII.GetString(dat).StartsWith("EVAL") Then
                        cen.UdpDataIn(dat)
                    End If
                Case ClsCentral.Tipos.MQTT
                    If WriteElementMqtt(cen.Circuitos.Item(Index).Topic, val) Then cen.Circuitos.Item(Index).Valor = val
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The UDP frame always carries 10 flag bytes for the whole condicionado table, not just the
    ''' edited entry. Each flag is 2 for true and 1 for false, and slots past the list count are 1.
    ''' The last byte stays 0. With [True, False, True] and Index 1 set to True, the flags are 2,2,2
    ''' followed by seven 1s. Local state changes only on an exact COMPLETED reply.
    ''' </summary>
    Public Sub EditCondicionado(ByVal val As Boolean, ByVal CentralNumber As Byte, ByVal Index As Byte)
        If Centrales.Count > CentralNumber Then
            If Centrales.Item(CentralNumber).Condicionados.Count > Index Then
                Dim cen As ClsCentral = Centrales.Item(CentralNumber)
                Select Case cen.Tipo
                    Case ClsCentral.Tipos.GaldaRo
                        Dim Trama(14) As Byte
                        Trama(0) = &H57
                        Trama(1) = &H43
                        Trama(2) = &H4F
                        Trama(3) = &H4E
                        For i = 0 To 9
                            If i < cen.Condicionados.Count Then
                                If Not i = Index Then
                                    If cen.Condicionados.Item(i).Valor Then
                                        Trama(i + 4) = 2
                                    Else
                                        Trama(i + 4) = 1
                                    End If
                                Else
                                    If val Then
                                        Trama(i + 4) = 2
                                    Else
                                        Trama(i + 4) = 1
                                    End If
                                End If
                            Else
                                Trama(i + 4) = 1
                            End If
                        Next
                        Dim udsend As ClsUdpSend = GetUdp
                        Trama = cen.CompletarTrama(Trama)
                        TimEnvio.Enabled = False
                        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                        TimEnvio.Enabled = True
                        If System.Text.Encoding.ASCII.GetString(dat) = "COMPLETED" Then
                            cen.Condicionados.Item(Index).Valor = val
                        End If
                    Case ClsCentral.Tipos.MQTT
                        ' The Boolean becomes 1 or 0 so WriteElementMqtt can map it through the
                        ' element's Value_0 and Value_1 texts when they are configured.
                        Dim v As Byte = 0
                        If val Then v = 1
                        If WriteElementMqtt(cen.Condicionados.Item(Index).Topic, v) Then cen.Condicionados.Item(Index).Valor = val
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Triggers a scene. The UDP frame carries the scene position plus one. For MQTT, 1 is
    ''' published, or the text configured for Value_1.
    ''' </summary>
    Public Sub SelectScene(ByVal CentralNumber As Byte, ByVal Index As Byte)
        If Centrales.Count > CentralNumber Then
            If Centrales.Item(CentralNumber).Escenas.Count > Index Then
                Dim cen As ClsCentral = Centrales.Item(CentralNumber)
                Select Case cen.Tipo
                    Case ClsCentral.Tipos.GaldaRo
                        Dim Trama(4) As Byte
                        Trama(0) = &H53
                        Trama(1) = &H53
                        Trama(2) = &H43
                        Trama(3) = &H45
                        Trama(4) = Index + 1
                        Trama = cen.CompletarTrama(Trama)
                        Dim udsend As ClsUdpSend = GetUdp
                        TimEnvio.Enabled = False
                        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                        TimEnvio.Enabled = True
                        If System.Text.Encoding.ASCII.GetString(dat).StartsWith("EVAL") Then
                            cen.UdpDataIn(dat)
                        End If
                    Case ClsCentral.Tipos.MQTT
                        WriteElementMqtt(cen.Escenas.Item(Index).Topic, 1)
                End Select

            End If
        End If
    End Sub


    ''' <summary>
    ''' Val must hold at least 30 entries. They are copied unchanged, with no +1 offset, into the
    ''' frame after the header and scene number, and a shorter array throws. MQTT centrals are not
    ''' handled.
    ''' </summary>
    Public Sub WriteScene(ByVal CentralNumber As Byte, ByVal Index As Byte, ByRef Val() As Byte)
        ' Val es un Byte Array de 30 elementos que cada uno representa el estado de un circuito (0 o 1).
        If EscenaExist(CentralNumber, Index) Then
            Dim cen As ClsCentral = Centrales.Item(CentralNumber)
            Select Case cen.Tipo
                Case ClsCentral.Tipos.GaldaRo
                    Dim Trama(34) As Byte
                    Trama(0) = &H57
                    Trama(1) = &H45
                    Trama(2) = &H53
                    Trama(3) = &H43
                    Trama(4) = Index + 1
                    For i = 0 To 29
                        Trama(i + 5) = Val(i)
                    Next
                    Trama = cen.CompletarTrama(Trama)
                    Dim udsend As ClsUdpSend = GetUdp
                    TimEnvio.Enabled = False
                    Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                    TimEnvio.Enabled = True
                    If System.Text.Encoding.ASCII.GetString(dat).StartsWith("EVAL") Then
                        cen.UdpDataIn(dat)
                    End If
                Case ClsCentral.Tipos.MQTT
                Case Else
            End Select
        End If
    End Sub

    ''' <summary>
    ''' CentralNumber is not range-checked here. On a reply with the expected prefix, byte 5 + i
    ''' minus one gives the state of circuit i, for as many circuits as the central has. Any other
    ''' outcome, including non-UDP centrals, returns an all-zero array.
    ''' </summary>
    Public Function ReadScene(ByVal CentralNumber As Byte, ByVal Index As Byte) As Short()
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        Select Case cen.Tipo
            Case ClsCentral.Tipos.GaldaRo
                Dim Trama(4) As Byte
                Trama(0) = &H52
                Trama(1) = &H45
                Trama(2) = &H53
                Trama(3) = &H43
                Trama(4) = Index + 1
                Trama = cen.CompletarTrama(Trama)
                Dim udsend As ClsUdpSend = GetUdp
                TimEnvio.Enabled = False
                Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                TimEnvio.Enabled = True
                If System.Text.Encoding.ASCII.GetString(dat).StartsWith("VESC") Then
                    Dim VecSale(29) As Short
                    For i = 0 To Centrales.Item(CentralNumber).Circuitos.Count - 1
                        VecSale(i) = dat(i + 5) - 1
                    Next
                    Return VecSale
                End If
            Case ClsCentral.Tipos.MQTT
            Case Else
        End Select
        Return New Short(30) {}
    End Function


    ''' <summary>
    ''' Sends the function's position plus one. The UDP reply does not change any local state. For
    ''' MQTT, 1 is published, or the text from the optional Value_1 attribute loaded in
    ''' cargarMQTTXml.
    ''' </summary>
    Public Sub SelectUserFunction(ByVal CentralNumber As Byte, ByVal Index As Byte)
        If Centrales.Count > CentralNumber Then
            If Centrales.Item(CentralNumber).UserFuncions.Count > Index Then
                Dim cen As ClsCentral = Centrales.Item(CentralNumber)
                Select Case cen.Tipo
                    Case ClsCentral.Tipos.GaldaRo
                        Dim Trama(7) As Byte
                        Trama(0) = &H44
                        Trama(1) = &H4F
                        Trama(2) = &H43
                        Trama(3) = &H4F
                        Trama(4) = &H4D
                        Trama(5) = &H41
                        Trama(6) = &H4E
                        Trama(7) = Index + 1
                        Trama = cen.CompletarTrama(Trama)
                        Dim udsend As ClsUdpSend = GetUdp
                        TimEnvio.Enabled = False
                        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                        TimEnvio.Enabled = True
                        If System.Text.Encoding.ASCII.GetString(dat) = "COMPLETED" Then
                        End If
                    Case ClsCentral.Tipos.MQTT
                        WriteElementMqtt(cen.UserFuncions.Item(Index).Topic, 1)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as SelectUserFunction but for the Comandos list: the index goes in the last frame
    ''' byte, and MQTT publishes 1 or its mapped text.
    ''' </summary>
    Public Sub SelectComando(ByVal CentralNumber As Byte, ByVal Index As Byte)
        If Centrales.Count > CentralNumber Then
            If Centrales.Item(CentralNumber).Comandos.Count > Index Then
                Dim cen As ClsCentral = Centrales.Item(CentralNumber)
                Select Case cen.Tipo
                    Case ClsCentral.Tipos.GaldaRo
                        Dim Trama(7) As Byte
                        Trama(0) = &H43
                        Trama(1) = &H4F
                        Trama(2) = &H4D
                        Trama(3) = &H41
                        Trama(4) = &H4E
                        Trama(5) = &H44
                        Trama(6) = &H4F
                        Trama(7) = Index + 1
                        Trama = cen.CompletarTrama(Trama)
                        Dim udsend As ClsUdpSend = GetUdp
                        TimEnvio.Enabled = False
                        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                        TimEnvio.Enabled = True
                        If System.Text.Encoding.ASCII.GetString(dat) = "COMPLETED" Then
                        End If
                    Case ClsCentral.Tipos.MQTT
                        WriteElementMqtt(cen.Comandos.Item(Index).Topic, 1)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The alarm value is sent unchanged, and the local Valor updates only on an exact reply match.
    ''' MQTT centrals are not handled, so nothing is sent or stored for them.
    ''' </summary>
    Public Sub EditAlarma(ByVal val As Byte, ByVal CentralNumber As Byte, ByVal Index As Byte)
        If AlarmExist(CentralNumber, Index) Then
            Dim cen As ClsCentral = Centrales.Item(CentralNumber)
            Select Case cen.Tipo
                Case ClsCentral.Tipos.GaldaRo
                    Dim Trama(8) As Byte
                    Trama(0) = &H53
                    Trama(1) = &H45
                    Trama(2) = &H54
                    Trama(3) = &H4E
                    Trama(4) = &H4F
                    Trama(5) = &H54
                    Trama(6) = &H49
                    Trama(7) = Index + 1
                    Trama(8) = val

                    Trama = cen.CompletarTrama(Trama)
                    Dim udsend As ClsUdpSend = GetUdp
                    TimEnvio.Enabled = False
                    Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                    TimEnvio.Enabled = True
                    If System.Text.Encoding.ASCII.GetString(dat) = "WIALMO" Then
                        cen.Alarmas.Item(Index).Valor = val
                    End If
                Case ClsCentral.Tipos.MQTT
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Sends the local clock as second, minute and hour, then a weekday code, then day, month and
    ''' two-digit year. Years are sent as offsets from 2000, so 2025 goes as 25. Non-UDP centrals
    ''' report success without sending.
    ''' </summary>
    Public Function SincDataTime(ByVal CentralNumber As Byte) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        Select Case cen.Tipo
            Case ClsCentral.Tipos.GaldaRo
                Dim udsend As ClsUdpSend = GetUdp
                Dim Trama(12) As Byte
                Trama(0) = &H53
                Trama(1) = &H45
                Trama(2) = &H54
                Trama(3) = &H46
                Trama(4) = &H48
                Trama(5) = Date.Now.Second
                Trama(6) = Date.Now.Minute
                Trama(7) = Date.Now.Hour
                ' DayOfWeek numbers Sunday as 0, but the frame expects Monday = 1 through Sunday =
                ' 7, so each day is mapped explicitly.
                Select Case Date.Now.DayOfWeek
                    Case DayOfWeek.Monday
                        Trama(8) = 1
                    Case DayOfWeek.Tuesday
                        Trama(8) = 2
                    Case DayOfWeek.Wednesday
                        Trama(8) = 3
                    Case DayOfWeek.Thursday
                        Trama(8) = 4
                    Case DayOfWeek.Friday
                        Trama(8) = 5
                    Case DayOfWeek.Saturday
                        Trama(8) = 6
                    Case DayOfWeek.Sunday
                        Trama(8) = 7
                End Select
                Trama(9) = Date.Now.Day
                Trama(10) = Date.Now.Month
                Trama(11) = Date.Now.Year - 2000
                Trama = cen.CompletarTrama(Trama)
                TimEnvio.Enabled = False
                Dim dat() As Byte = udsend.SendTrama(cen, Trama)
                TimEnvio.Enabled = True
                If System.Text.Encoding.ASCII.GetString(dat).Contains("SETFHOK") Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Non-UDP centrals get the local short date. For UDP, reply byte 6 selects a day label (2..8
    ''' for the weekdays, 9 and 10 for the two special days; any other code adds no label). Bytes 7
    ''' to 11 are each reduced by one and padded to two digits. Bytes 15, 31, 11, 4, 26 print as
    ''' 14:30   10/04/25 after the label. A reply with another prefix yields Error.
    ''' </summary>
    Public Function ReadDate(ByVal CentralNumber As Byte) As String
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then
            Return Date.Now.ToShortDateString
        End If
        Dim Trama() As Byte = {&H45, &H53, &H54, &H41, &H44, &H4F, &H49, &H4E, &H53, &H54}
        Dim udsend As ClsUdpSend = GetUdp
        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True

        If System.Text.Encoding.ASCII.GetString(dat).StartsWith("ESTACT") Then
            Dim dias As String = ""
            Select Case dat(6)
                Case 2
                    dias = "Lunes -  "
                Case 3
                    dias = "Martes -  "
                Case 4
                    dias = "Miercoles -  "
                Case 5
                    dias = "Jueves -  "
                Case 6
                    dias = "Viernes -  "
                Case 7
                    dias = "Sabado -  "
                Case 8
                    dias = "Domingo -  "
                Case 9
                    dias = "Especial 1  "
                Case 10
                    dias = "Especial  2  "
            End Select
            dias += (dat(7) - 1).ToString.PadLeft(2, "0") & ":" & (dat(8) - 1).ToString.PadLeft(2, "0") & "   " & (dat(9) - 1).ToString.PadLeft(2, "0") & "/" & (dat(10) - 1).ToString.PadLeft(2, "0") & "/" & (dat(11) - 1).ToString.PadLeft(2, "0")
            Return dias
        End If
        Return "Error"
    End Function

    ''' <summary>
    ''' valores must hold at least 60 entries. Each becomes 2 (true) or 1 (false) after the header,
    ''' and the final byte stays 0. Non-UDP centrals report success without sending.
    ''' </summary>
    Public Function WriteEnableHor(ByVal CentralNumber As Byte, ByVal valores() As Boolean) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return True
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(64) As Byte
        Trama(0) = &H57
        Trama(1) = &H48
        Trama(2) = &H4F
        Trama(3) = &H52
        For i As Integer = 0 To 59
            If valores(i) Then
                Trama(i + 4) = 2
            Else
                Trama(i + 4) = 1
            End If
        Next
        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False

        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat) = "COMPLETED" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Decodes reply bytes from offset 5: 1 means False and any other value True, so slot i - 5
    ''' holds the flag for reply byte i. Non-UDP centrals get 60 False values. A reply with another
    ''' prefix returns a short all-False array.
    ''' </summary>
    Public Function ReadEnableHor(ByVal CentralNumber As Byte) As Boolean()
        Dim temp(59) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return temp
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(8) As Byte
        Trama(0) = &H45
        Trama(1) = &H4E
        Trama(2) = &H41
        Trama(3) = &H42
        Trama(4) = &H4C
        Trama(5) = &H45
        Trama(6) = &H48
        Trama(7) = &H4F
        Trama(8) = &H52

        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat).StartsWith("ENHOR") Then
            For i As Integer = 5 To dat.Length - 1
                If dat(i) = 1 Then
                    temp(i - 5) = False
                Else
                    temp(i - 5) = True
                End If
            Next
            Return temp
        End If
        Return New Boolean(3) {}
    End Function

    ''' <summary>
    ''' Places day/month in the current year, or in the next year if that date has already passed
    ''' today. If today is 1 June, day 15 month 3 gives 15 March of next year. An impossible date
    ''' such as day 31 month 2 throws inside the constructor and yields a date one year back
    ''' instead.
    ''' </summary>
    Private Function CrearFecha(ByVal dia As Byte, ByVal Mes As Byte) As Date
        Try
            Dim td As New DateTime(Date.Now.Year, Mes, dia)
            If Date.Compare(td, Date.Today) < 0 Then td = td.AddYears(1)
            Return td
        Catch ex As Exception
            Return Date.Now.AddYears(-1)
        End Try
    End Function

    ''' <summary>
    ''' NumeroDia 1 asks for the first special-day list, and any other value asks for the second.
    ''' Reply bytes from offset 4 are read in (month, day) pairs with no -1 offset. Past dates,
    ''' including CrearFecha's error value, are dropped. Each remaining date is inserted before the
    ''' first one it does not exceed, so the result is ascending and keeps duplicates.
    ''' </summary>
    Public Function ReadSpecialDay(ByVal CentralNumber As Byte, ByVal NumeroDia As Byte) As List(Of Date)
        Dim temp As New List(Of Date)
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return temp
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(8) As Byte
        Trama(0) = &H52
        Trama(1) = &H45
        Trama(2) = &H41
        Trama(3) = &H44
        Trama(4) = &H44
        Trama(5) = &H41
        Trama(6) = &H59
        If NumeroDia = 1 Then
            Trama(7) = &H31
        Else
            Trama(7) = &H32
        End If
        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat).StartsWith("CFDA") Then
            For i As Integer = 4 To dat.Length - 1 Step 2
                Dim temporal As Date = CrearFecha(dat(i + 1), dat(i))
                If Date.Compare(temporal, Date.Today) < 0 Then
                    Continue For
                End If
                Dim ins As Boolean = False
                For x As Integer = 0 To temp.Count - 1
                    If Date.Compare(temporal, temp(x)) <= 0 Then
                        temp.Insert(x, temporal)
                        ins = True
                        Exit For
                    End If
                Next
                If Not ins Then temp.Add(temporal)
            Next
        End If
        Return temp
    End Function

    ''' <summary>
    ''' Dates go as (month, day) pairs starting at offset 8. The 59-byte frame fits at most 25
    ''' dates; unused pairs stay 0. NumeroDia is written unchanged. Success requires an exact
    ''' COMPLETED reply.
    ''' </summary>
    Public Function WriteSpecialDay(ByVal CentralNumber As Byte, ByVal Fechas As List(Of Date), ByVal NumeroDia As Byte) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return True
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(58) As Byte
        Trama(0) = &H57
        Trama(1) = &H52
        Trama(2) = &H49
        Trama(3) = &H44
        Trama(4) = &H41
        Trama(5) = &H59
        Trama(6) = &H45
        Trama(7) = NumeroDia

        For i As Integer = 0 To Fechas.Count - 1
            Trama(i * 2 + 8) = Fechas(i).Month
            Trama(i * 2 + 9) = Fechas(i).Day
        Next
        Trama = cen.CompletarTrama(Trama)

        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat) = "COMPLETED" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A day's timetable travels in 4 packets, numbered 1..4 at byte 6. Each carries 20 entries of
    ''' (hour, minute, device, value) written unchanged, and missing entries are filled with
    ''' &amp;H42. With 45 entries, packet 3 carries entries 40..44 plus 15 filler entries, and
    ''' packet 4 is all filler. Each packet uses its own sender from udpArray.
    ''' </summary>
    Public Function WriteHorarios(ByVal CentralNumber As Byte, ByVal TimeTable As List(Of Horario), ByVal Dia As Byte) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return True
        Dim VecIndex As Byte = 1
        Dim ReSend As Byte = 0

        Dim udpArray(3) As ClsUdpSend
        udpArray(0) = GetUdp
        udpArray(1) = GetUdp
        udpArray(2) = GetUdp
        udpArray(3) = GetUdp
        While VecIndex < 5 And ReSend < 3
            Dim Trama(87) As Byte
            Trama(0) = &H48
            Trama(1) = &H4F
            Trama(2) = &H52
            Trama(3) = &H57
            Trama(4) = &H52
            Trama(5) = &H49
            Trama(6) = VecIndex
            Trama(7) = Dia
            Dim inicio As Integer = (VecIndex - 1) * 20
            Dim pos As Integer = 8
            For i As Integer = inicio To inicio + 19
                If i < TimeTable.Count Then
                    Dim elemento = TimeTable(i)
                    Trama(pos) = elemento.Hora
                    Trama(pos + 1) = elemento.Minuto
                    Trama(pos + 2) = elemento.DeviceNumber
                    Trama(pos + 3) = elemento.Value
                Else
                    Trama(pos) = &H42
                    Trama(pos + 1) = &H42
                    Trama(pos + 2) = &H42
                    Trama(pos + 3) = &H42
                End If
                pos += 4
            Next
            Trama = cen.CompletarTrama(Trama)
            TimEnvio.Enabled = False
            Dim dat() As Byte = udpArray(VecIndex - 1).SendTrama(cen, Trama)
            TimEnvio.Enabled = True
            ' A reply with the expected prefix resets the retry count and moves to the next
            ' packet. Three failures in a row on the same packet end the loop and return False.
            If System.Text.Encoding.ASCII.GetString(dat).StartsWith("HWRT") Then
                ReSend = 0
                VecIndex += 1
                If VecIndex >= 5 Then Return True
            Else
                ReSend += 1
            End If
        End While
        Return False
    End Function

    ''' <summary>
    ''' Sends a single packet of (hour, minute, device, value) groups. At most 12 fit in the 53-byte
    ''' frame, and the rest of the frame is filled with &amp;H42. Success requires an exact
    ''' COMPLETED reply.
    ''' </summary>
    Public Function WriteEventosHorarios(ByVal CentralNumber As Byte, ByVal Dias As List(Of Horario)) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return True
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(52) As Byte
        Trama(0) = &H57
        Trama(1) = &H54
        Trama(2) = &H47
        Trama(3) = &H52
        Dim cont As Integer = 4
        For Each h As Horario In Dias
            Trama(cont) = h.Hora
            Trama(cont + 1) = h.Minuto
            Trama(cont + 2) = h.DeviceNumber
            Trama(cont + 3) = h.Value
            cont += 4
        Next
        For i As Integer = cont To Trama.Length - 1
            Trama(i) = &H42
        Next
        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat) = "COMPLETED" Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ReadEventosHorarios(ByVal CentralNumber As Byte) As List(Of Horario)
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        Dim dias As New List(Of Horario)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return dias
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(8) As Byte
        Trama(0) = &H52
        Trama(1) = &H45
        Trama(2) = &H54
        Trama(3) = &H52
        Trama(4) = &H49
        Trama(5) = &H47
        Trama(6) = &H47
        Trama(7) = &H45
        Trama(8) = &H52
        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True

        ' Reply bytes from offset 4 are each reduced by one, and 12 groups of four are checked.
        ' Hour must be 0-23, minute 0-59, device 0-60 and value 0-240. Filler &H42 becomes 65 and
        ' fails the hour check, so unused slots never turn into entries.
        If System.Text.Encoding.ASCII.GetString(dat).StartsWith("TIGR") Then
            Dim vec(48) As Integer
            For i As Integer = 4 To dat.Length - 1
                vec(i - 4) = dat(i) - 1
            Next
            For i As Integer = 0 To 44 Step 4
                If vec(i) < 24 And vec(i) >= 0 And vec(i + 1) >= 0 And vec(i + 1) < 60 And vec(i + 2) >= 0 And vec(i + 2) <= 60 And vec(i + 3) >= 0 And vec(i + 3) <= 240 Then
                    dias.Add(New Horario(CentralNumber, vec(i), vec(i + 1), vec(i + 2), vec(i + 3)))
                End If
            Next
        End If

        Return dias
    End Function

    ''' <summary>
    ''' Requests a day's timetable packet by packet. The first request uses one header. Each later
    ''' one uses another header that asks for the packet after the number just received, sent
    ''' through the matching sender in udpArray. A return of 0 repeats the same request. ReSend is
    ''' never reset, so three failures anywhere in the sequence end it with an empty list.
    ''' </summary>
    Public Function ReadHorarios(ByVal CentralNumber As Byte, ByVal Dia As Byte) As List(Of Horario)
        Dim localHorarios As New List(Of Horario)
        If Not Centrales.Item(CentralNumber).Tipo = ClsCentral.Tipos.GaldaRo Then Return localHorarios
        Dim vecValores(320) As Integer

        Dim udpArray(3) As ClsUdpSend
        udpArray(0) = GetUdp
        udpArray(1) = GetUdp
        udpArray(2) = GetUdp
        udpArray(3) = GetUdp
        Dim TramaHorarios(7) As Byte
        TramaHorarios(0) = &H52
        TramaHorarios(1) = &H45
        TramaHorarios(2) = &H41
        TramaHorarios(3) = &H44
        TramaHorarios(4) = &H48
        TramaHorarios(5) = &H4F
        TramaHorarios(6) = &H52
        TramaHorarios(7) = Dia
        Dim ReSend As Integer = 0
        Dim UdpIndex As Byte = 0
        While ReSend < 3
            Dim dat As Integer = RecepciónPacketeHorario(CentralNumber, TramaHorarios, vecValores, udpArray(UdpIndex))
            If dat = 0 Then
                ReSend += 1
            ElseIf dat < 4 Then
                TramaHorarios(0) = &H48
                TramaHorarios(1) = &H4F
                TramaHorarios(2) = &H52
                TramaHorarios(3) = &H45
                TramaHorarios(4) = &H41
                TramaHorarios(5) = &H44
                TramaHorarios(6) = dat + 1
                TramaHorarios(7) = Dia
                UdpIndex = dat
            Else
                ' Runs once packet 4 has arrived. All 80 groups of the 320-value buffer go through
                ' the same range checks as ReadEventosHorarios, and any group that fails them is
                ' skipped.
                For i As Integer = 0 To 316 Step 4
                    If vecValores(i) < 24 And vecValores(i) >= 0 And vecValores(i + 1) >= 0 And vecValores(i + 1) < 60 And vecValores(i + 2) >= 0 And vecValores(i + 2) <= 60 And vecValores(i + 3) >= 0 And vecValores(i + 3) <= 240 Then
                        localHorarios.Add(New Horario(CentralNumber, vecValores(i), vecValores(i + 1), vecValores(i + 2), vecValores(i + 3)))
                    End If
                Next
                Return localHorarios
            End If
        End While
        Return localHorarios
    End Function

    ''' <summary>
    ''' Sends one request and, if the reply carries the expected prefix, copies its payload into
    ''' Valores. The slot is offset by the packet number in reply byte 3. The return value is that
    ''' packet number, or 0 on any other reply. Reassigning Data here does not replace the caller's
    ''' array variable, so ReadHorarios can keep editing its own header.
    ''' </summary>
    Private Function RecepciónPacketeHorario(ByVal CentralNumber As Byte, ByVal Data() As Byte, ByRef Valores() As Integer, ByRef udpS As ClsUdpSend) As Byte
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        Data = cen.CompletarTrama(Data)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udpS.SendTrama(cen, Data)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat).StartsWith("EHR") Then
            ' cont = (n - 1) * 80 - 4, so reply byte i (from 4) lands at (n - 1) * 80 + (i - 4).
            ' For packet 2, byte 4 lands at index 80, the first slot after packet 1's 80 values.
            Dim cont As Integer = dat(3) - 1
            cont *= 80
            cont -= 4
            For i As Integer = 4 To dat.Length - 1
                Valores(cont + i) = dat(i) - 1
            Next
            Return dat(3)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Clears the special days on UDP centrals. It is successful only when the reply text matches
    ''' exactly; non-UDP centrals report success without sending.
    ''' </summary>
    Public Function DeleteSpecialDay(ByVal CentralNumber As Byte) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return True
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(11) As Byte
        Trama(0) = &H43
        Trama(1) = &H4C
        Trama(2) = &H45
        Trama(3) = &H41
        Trama(4) = &H52
        Trama(5) = &H45
        Trama(6) = &H53
        Trama(7) = &H50
        Trama(8) = &H43
        Trama(9) = &H44
        Trama(10) = &H41
        Trama(11) = &H59
        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat) = "DIAS ESPECIALES BORRADOS" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears the timetables on UDP centrals with the same exact-reply rule as DeleteSpecialDay.
    ''' </summary>
    Public Function DeleteHorario(ByVal CentralNumber As Byte) As Boolean
        Dim cen As ClsCentral = Centrales.Item(CentralNumber)
        If Not cen.Tipo = ClsCentral.Tipos.GaldaRo Then Return True
        Dim udsend As ClsUdpSend = GetUdp
        Dim Trama(11) As Byte
        Trama(0) = &H43
        Trama(1) = &H4C
        Trama(2) = &H45
        Trama(3) = &H41
        Trama(4) = &H52
        Trama(5) = &H48
        Trama(6) = &H4F
        Trama(7) = &H52
        Trama(8) = &H41
        Trama(9) = &H52
        Trama(10) = &H49
        Trama(11) = &H4F
        Trama = cen.CompletarTrama(Trama)
        TimEnvio.Enabled = False
        Dim dat() As Byte = udsend.SendTrama(cen, Trama)
        TimEnvio.Enabled = True
        If System.Text.Encoding.ASCII.GetString(dat) = "HORARIOS BORRADOS" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Every read has a side effect: it creates a new sender and asks Iniciar for the port after
    ''' UdpSendPort. Iniciar's return value is stored, so the next read starts one above it.
    ''' </summary>
    Private ReadOnly Property GetUdp As ClsUdpSend
        Get
            Dim udsend As New ClsUdpSend
            UdpSendPort = udsend.Iniciar(UdpSendPort + 1)
            Return udsend
        End Get
    End Property

    ''' <summary>
    ''' Loads the user file on first use, when the set is empty. It returns the first user whose
    ''' name and stored key both equal the arguments, and assigns Us only on a match.
    ''' </summary>
    Public Function UserExist(Name As String, Pass As String, ByRef Us As ClsUser) As Boolean
        If Usuarios.Count < 1 Then CargarUsuarios()
        For Each u As ClsUser In Usuarios
            If u.Nombre = Name And u.key = Pass Then
                Us = u
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Searches only the users already loaded and never triggers CargarUsuarios. When nothing
    ''' matches it returns a new empty ClsUser rather than Nothing.
    ''' </summary>
    Public Function GetUser(Name As String, Pass As String) As ClsUser
        For Each u As ClsUser In Usuarios
            If u.Nombre = Name And u.key = Pass Then
                Return u
            End If
        Next
        Return New ClsUser
    End Function

    ''' <summary>
    ''' Each user takes three encrypted lines: name, key and a permission string. Characters 0-9 set
    ''' the feature flags, 10-19 the screen flags, and characters 21 onward set Permisos(1..99).
    ''' Flags are only ever set to True. EstadoCuenta caps the number loaded: 11 gives 1, 12 gives
    ''' 5, 13 gives 50, 14 gives 1000, and any other value has no cap. The function returns True
    ''' whether or not the file exists.
    ''' </summary>
    Public Function CargarUsuarios() As Boolean
        Usuarios.Clear()
        If New IO.FileInfo(Ruta).Exists Then
            Dim myStream As New StreamReader(Ruta)
            Using myStream
                Dim count As Integer
                Dim strTex As String = myStream.ReadLine
                Do While Not IsNothing(strTex)
                    Dim Us As New ClsUser
                    Us.Nombre = ClsEncriptar.Decrypt(strTex, Key)
                    Us.key = ClsEncriptar.Decrypt(myStream.ReadLine, Key)
                    Dim Permisos As String = ClsEncriptar.Decrypt(myStream.ReadLine, Key)

                    If Permisos(0) = "1" Then Us.AdminUsers = True
                    If Permisos(1) = "1" Then Us.Horarios = True
                    If Permisos(2) = "1" Then Us.Alarmas = True
                    If Permisos(3) = "1" Then Us.Escenas = True
                    If Permisos(4) = "1" Then Us.Circuitos = True
                    If Permisos(5) = "1" Then Us.Consignas = True
                    If Permisos(6) = "1" Then Us.Condicionados = True
                    If Permisos(7) = "1" Then Us.Funciones = True
                    If Permisos(8) = "1" Then Us.Comandos = True
                    If Permisos(9) = "1" Then Us.Credenciales = True

                    If Permisos(10) = "1" Then Us.Pantalla1 = True
                    If Permisos(11) = "1" Then Us.Pantalla2 = True
                    If Permisos(12) = "1" Then Us.Pantalla3 = True
                    If Permisos(13) = "1" Then Us.Pantalla4 = True
                    If Permisos(14) = "1" Then Us.Pantalla5 = True
                    If Permisos(15) = "1" Then Us.Pantalla6 = True
                    If Permisos(16) = "1" Then Us.Pantalla7 = True
                    If Permisos(17) = "1" Then Us.Pantalla8 = True
                    If Permisos(18) = "1" Then Us.Pantalla9 = True
                    If Permisos(19) = "1" Then Us.Pantalla10 = True


                    For i As Integer = 1 To 99
                        If Permisos(20 + i) = "1" Then
                            Us.Permisos(i) = True
                        End If
                    Next
                    Usuarios.Add(Us)
                    count += 1
                    Select Case EstadoCuenta
                        Case 11
                            If count >= 1 Then Exit Do
                        Case 12
                            If count >= 5 Then Exit Do
                        Case 13
                            If count >= 50 Then Exit Do
                        Case 14
                            If count >= 1000 Then Exit Do
                        Case Else

                    End Select
                    strTex = myStream.ReadLine
                Loop
                myStream.Close()
            End Using
            Return True
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Deletes and rewrites the whole user file, three encrypted lines per user. The flag string
    ''' holds 10 feature flags and 10 screen flags, in the same order the loader reads them,
    ''' followed by Permisos(0..99). Any exception returns False, possibly after the old file is
    ''' already gone.
    ''' </summary>
    Public Function GuardarUsuarios() As Boolean
        Try
            Dim fiq As New FileInfo(Ruta)
            If fiq.Exists Then fiq.Delete()
            Dim texWr As New StreamWriter(Ruta)
            Using texWr
                For i = 0 To Usuarios.Count - 1
                    Dim Us = Usuarios(i)
                    texWr.WriteLine(ClsEncriptar.Encrypt(Us.Nombre, Key))
                    texWr.WriteLine(ClsEncriptar.Encrypt(Us.key, Key))
                    Dim Permisos As String = ""
                    If Us.AdminUsers Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Horarios Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Alarmas Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Escenas Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Circuitos Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Consignas Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Condicionados Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Funciones Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Comandos Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Credenciales Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If

                    If Us.Pantalla1 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla2 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla3 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla4 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla5 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla6 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla7 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla8 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla9 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    If Us.Pantalla10 Then
                        Permisos &= "1"
                    Else
                        Permisos &= "0"
                    End If
                    For j As Integer = 0 To 99
                        If Us.Permisos(j) Then
                            Permisos &= "1"
                        Else
                            Permisos &= "0"
                        End If
                    Next
                    texWr.WriteLine(ClsEncriptar.Encrypt(Permisos, Key))
                Next
                texWr.Close()
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rereads the first line of the info file only when its last-write time has changed, and
    ''' otherwise returns the cached value. Up to three attempts are made, waiting 0, 100 and 200 ms
    ''' after failures. FechaFile is updated before the read, so if all attempts fail, the stale
    ''' value is returned until the file changes again.
    ''' </summary>
    Public ReadOnly Property PublicIp As String
        Get
            Dim FechaArchivo As Date = File.GetLastWriteTime("C:\Users\Public\Documents\log\info.dat")
            If Not Date.Compare(FechaArchivo, FechaFile) = 0 Then
                FechaFile = FechaArchivo
                For i As Byte = 0 To 2
                    Try
                        Dim sr As StreamReader = New StreamReader("C:\Users\Public\Documents\log\info.dat")
                        IpPublica = sr.ReadLine()
                        sr.Close()
                        Return IpPublica
                    Catch ex As Exception
                        Threading.Thread.Sleep(100 * i)
                        Continue For
                    End Try
                Next
            End If
            Return IpPublica
        End Get
    End Property


#Region "MQTT"
    ''' <summary>
    ''' Does nothing when the MQTT config file is missing. Otherwise it points the client at the
    ''' broker from the config with a fixed client id, attaches the handlers and starts the managed
    ''' client. StartAsync is not awaited, and the managed client reconnects by itself.
    ''' </summary>
    Private Sub IniciarMQTT()
        If cargarMQTTXml() Then
            Dim messageBuilder = New MqttClientOptionsBuilder()
            messageBuilder.WithClientId("Web")
            messageBuilder.WithTcpServer(MqttIp, MqttPort)
            options.WithClientOptions(messageBuilder.Build())
            AddHandler mqttClient.Disconnected, AddressOf Disconnected
            AddHandler mqttClient.Connected, AddressOf Connected
            AddHandler mqttClient.ApplicationMessageReceived, AddressOf MessageReceived
            mqttClient.StartAsync(options.Build())
        End If
    End Sub


    ''' <summary>
    ''' MqttCentral is created only when the Config node has both ip and Port. Later element nodes
    ''' call MqttCentral.Index, so Config must come first. Each element is added both to
    ''' MqttCentral's lists and to Element under its topic. Value_N attributes build the
    ''' number-to-text map that WriteElementMqtt and MessageReceived both use.
    ''' </summary>
    Private Function cargarMQTTXml() As Boolean
        If New FileInfo("C:\inetpub\wwwroot\App_Data\MQTT.xml").Exists Then
            Element.Clear()
            Dim nomb As String, tip As String, TopicSend As String
            Using reader As XmlTextReader = New XmlTextReader("C:\inetpub\wwwroot\App_Data\MQTT.xml") 'Load the reader 
                Do While (reader.Read())
                    Select Case reader.Name
                        Case "Config"
                            Dim port As String = reader.GetAttribute("Port")
                            Dim ip As String = reader.GetAttribute("ip")
                            If Not IsNothing(ip) Then
                                MqttIp = ip
                                If Not IsNothing(port) Then
                                    If IsNumeric(port) Then MqttPort = CInt(port)
                                    MqttCentral = New ClsCentral("Mqtt", "255.255.255.1", port, "", False, Centrales.Count)
                                    MqttCentral.Tipo = ClsCentral.Tipos.MQTT
                                End If
                            End If
                        Case "Circuito"
                            Dim ele As New MQTTElement(MQTTElement.MQQTTElementType.Circuit)
                            ' These variables live outside the read loop, so they are cleared for
                            ' each Circuito node; otherwise a node missing an attribute would
                            ' inherit the previous node's value.
                            nomb = Nothing : tip = Nothing : TopicSend = Nothing
                            For i As Integer = 0 To reader.AttributeCount - 1
                                reader.MoveToAttribute(i)
                                Select Case reader.Name
                                    Case "Nombre"
                                        nomb = reader.Value
                                    Case "Tipo"
                                        tip = reader.Value
                                    Case "Topic"
                                        TopicSend = reader.Value
                                    Case Else
                                        If reader.Name.StartsWith("Value_") Then
                                            ' An attribute such as Value_3 gives the key 3. Names
                                            ' whose remainder is not numeric are ignored.
                                            Dim name As String = Replace(reader.Name, "Value_", "")
                                            If IsNumeric(name) Then ele.Valores.Add(CInt(name), reader.Value)
                                        End If
                                End Select
                            Next
                            If IsNumeric(tip) And Not IsNothing(nomb) And Not IsNothing(TopicSend) Then
                                Dim cir As New ClsCircuito(nomb, tip, MqttCentral.Index, MqttCentral.Circuitos.Count)
                                cir.Topic = TopicSend
                                MqttCentral.Circuitos.Add(cir)

                                ele.Element = cir
                                ele.Topic = cir.Topic
                                Element.Add(cir.Topic, ele)

                            End If
                        Case "Sensores"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim tipo As String = reader.GetAttribute("Tipo")
                            Dim Topic As String = reader.GetAttribute("Topic")
                            If IsNumeric(tipo) And Not IsNothing(nombre) And Not IsNothing(Topic) Then
                                Dim se As New ClsSensor(nombre, tipo, MqttCentral.Index, MqttCentral.Sensores.Count)
                                se.Topic = Topic
                                MqttCentral.Sensores.Add(se)
                                Dim el As New MQTTElement(MQTTElement.MQQTTElementType.Sensor)
                                el.Element = se
                                el.Topic = se.Topic
                                Element.Add(se.Topic, el)
                            End If
                        Case "Consigna"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim unidad As String = reader.GetAttribute("Unidad")
                            Dim max As String = reader.GetAttribute("Max")
                            Dim min As String = reader.GetAttribute("Min")
                            Dim img As String = reader.GetAttribute("Image")
                            Dim Topic As String = reader.GetAttribute("Topic")
                            If IsNumeric(max) And IsNumeric(min) And Not IsNothing(nombre) And Not IsNothing(Topic) Then
                                Dim cons As New ClsConsigna(nombre, MqttCentral.Index, MqttCentral.Consignas.Count)
                                cons.Maximo = max
                                cons.Minimo = min
                                cons.Unidad = unidad
                                cons.Topic = Topic
                                If Not IsNothing(img) AndAlso img.Length > 5 Then cons.Image = img
                                MqttCentral.Consignas.Add(cons)
                                Dim el As New MQTTElement(MQTTElement.MQQTTElementType.Setpoint)
                                el.Element = cons
                                el.Topic = cons.Topic
                                Element.Add(cons.Topic, el)

                            End If
                        Case "Condicionado"
                            Dim ele As New MQTTElement(MQTTElement.MQQTTElementType.Condicionado)

                            Dim nombre As String
                            Dim TopicCond As String

                            For i As Integer = 0 To reader.AttributeCount - 1
                                reader.MoveToAttribute(i)
                                Select Case reader.Name
                                    Case "Nombre"
                                        nombre = reader.Value
                                    Case "Topic"
                                        TopicCond = reader.Value
                                    Case Else
                                        If reader.Name.StartsWith("Value_") Then
                                            Dim name As String = Replace(reader.Name, "Value_", "")
                                            If IsNumeric(name) Then ele.Valores.Add(CInt(name), reader.Value)
                                        End If
                                End Select
                            Next


                            If Not IsNothing(nombre) And Not IsNothing(TopicCond) Then
                                Dim cond As New ClsCondicionado(nombre, MqttCentral.Index, MqttCentral.Condicionados.Count)
                                cond.Topic = TopicCond
                                MqttCentral.Condicionados.Add(cond)
                                ele.Element = cond
                                ele.Topic = cond.Topic
                                Element.Add(cond.Topic, ele)
                            End If
                        Case "UserFuncions"
                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim img As String = reader.GetAttribute("Image")
                            Dim Topic As String = reader.GetAttribute("Topic")
                            ' Value_1 is the only mapping a user function gets. It gives the text
                            ' SelectUserFunction publishes instead of 1.
                            Dim val As String = reader.GetAttribute("Value_1")
                            If Not IsNothing(nombre) And Not IsNothing(Topic) Then
                                Dim escen As New ClsEscena(nombre, MqttCentral.Index, MqttCentral.UserFuncions.Count)
                                If Not IsNothing(img) Then
                                    If img.Length > 5 Then
                                        escen.Image = img
                                    End If
                                End If
                                escen.Topic = Topic
                                MqttCentral.UserFuncions.Add(escen)
                                Dim el As New MQTTElement(MQTTElement.MQQTTElementType.UserFunction)
                                If Not IsNothing(val) Then el.Valores.Add(1, val)
                                el.Element = escen
                                el.Topic = escen.Topic
                                Element.Add(escen.Topic, el)
                            End If
                    End Select

                Loop
            End Using
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Maps the payload text back to a number through the element's Valores. A later matching entry
    ''' overrides an earlier one. When no text matches, a numeric payload is used directly. With
    ''' {0:"OFF", 1:"ON"}, "ON" gives 1, "7" gives 7, and "abc" or "-2" changes nothing.
    ''' </summary>
    Private Sub MessageReceived(sender As Object, v As MqttApplicationMessageReceivedEventArgs)
        If Element.ContainsKey(v.ApplicationMessage.Topic) Then
            Dim ele As MQTTElement = Element.Item(v.ApplicationMessage.Topic)
            Dim val As Integer = -1
            Dim str As String = v.ApplicationMessage.ConvertPayloadToString

            For i As Integer = 0 To ele.Valores.Count - 1
                If str = ele.Valores.ElementAt(i).Value Then val = ele.Valores.ElementAt(i).Key
            Next

            If val < 0 Then
                If IsNumeric(str) Then val = CInt(str)
            End If
            If val >= 0 Then
                Select Case ele.Type
                    Case MQTTElement.MQQTTElementType.UserFunction

                    Case MQTTElement.MQQTTElementType.Circuit
                        DirectCast(ele.Element, ClsCircuito).Valor = val
                    Case MQTTElement.MQQTTElementType.Condicionado
                        Dim c As ClsCondicionado = DirectCast(ele.Element, ClsCondicionado)
                        ' Only the value 1 counts as True, so a payload mapped or parsed to 2
                        ' turns the condicionado off.
                        If val = 1 Then
                            c.Valor = True
                        Else
                            c.Valor = False
                        End If
                    Case MQTTElement.MQQTTElementType.Sensor
                        DirectCast(ele.Element, ClsSensor).Val = val
                    Case MQTTElement.MQQTTElementType.Setpoint
                        DirectCast(ele.Element, ClsConsigna).Valor = val
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends one line to a debug text file, opening and closing the file on each call.
    ''' </summary>
    Private Sub LogDato(txt As Object)
        Using writer As StreamWriter = New StreamWriter("C:\Users\Public\Documents\log\Depu.txt", True)
            writer.WriteLine(txt)
            writer.Close()
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Shares one TripleDES provider across all calls. The key is the MD5 hash of the key text (16
    ''' bytes), ECB mode is used, and text goes through ASCII, so non-ASCII characters come back as
    ''' '?'. Output is Base64.
    ''' </summary>
    Public Class ClsEncriptar
        Private Shared DesProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider
        Private Shared MD5 As New System.Security.Cryptography.MD5CryptoServiceProvider()

        Private Shared Function MD5Hash(ByVal value As String) As Byte()
            Return MD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(value))
        End Function

        Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal key As String) As String
            DesProvider.Key = Inst.ClsEncriptar.MD5Hash(key)
            DesProvider.Mode = System.Security.Cryptography.CipherMode.ECB
            Dim Buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(stringToEncrypt)
            Return Convert.ToBase64String(DesProvider.CreateEncryptor().TransformFinalBlock(Buffer, 0, Buffer.Length))
        End Function

        Public Shared Function Decrypt(ByVal encryptedString As String, ByVal key As String) As String
            Try
                DesProvider.Key = Inst.ClsEncriptar.MD5Hash(key)
                DesProvider.Mode = System.Security.Cryptography.CipherMode.ECB
                Dim Buffer As Byte() = Convert.FromBase64String(encryptedString)
                ' Any failure, such as invalid Base64 or a wrong key that breaks the padding,
                ' returns an empty string instead of throwing.
                Return System.Text.Encoding.ASCII.GetString(DesProvider.CreateDecryptor().TransformFinalBlock(Buffer, 0, Buffer.Length))
            Catch ex As Exception
                Return ""
            End Try

        End Function
    End Class

    ''' <summary>
    ''' As an Async Sub it cannot be awaited, so Finalizar carries on while the client is still
    ''' stopping.
    ''' </summary>
    Private Async Sub MqttFinalizar()
        Await mqttClient.StopAsync()
    End Sub

    ''' <summary>
    ''' Runs on every connect, including automatic reconnects, so subscriptions are restored each
    ''' time. Every topic in Element is subscribed except user functions, which are only published.
    ''' </summary>
    Private Async Sub Connected(sender As Object, v As MqttClientConnectedEventArgs)
        For i As Integer = 0 To Element.Count - 1
            Dim el As MQTTElement = Element.ElementAt(i).Value
            If el.Type <> MQTTElement.MQQTTElementType.UserFunction Then Await mqttClient.SubscribeAsync(New TopicFilterBuilder().WithTopic(el.Topic).Build())
        Next
    End Sub

    Public Async Sub Disconnected(sender As Object, v As MqttClientDisconnectedEventArgs)
    End Sub

End Module
