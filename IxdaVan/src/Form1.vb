Imports System.IO
Imports System.Xml
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text


Public Class Form1
    ''' <summary>
    ''' Set by a successful LoginDialog and cleared by the Cerrar sesión menu item; Form1_Load also
    ''' sets it before closing when the license check fails.
    ''' </summary>
    Dim Loged As Boolean = False
    ''' <summary>
    ''' Folder for the daily history XML files that CreaHistorico and CreaHistoricoAnalizadores
    ''' write, one file per day and kind.
    ''' </summary>
    Const Ruta As String = "C:\inetpub\wwwroot\historicos\"
    Public Const RutaKey As String = "C:\Users\Public\Documents\"
    Dim InstallFolder As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
    Const Key As String = "<LICENSE_ENCRYPTION_KEY>"
    Public Mail As String
    Dim Pass As String
    Dim Ip As String = ""
    ''' <summary>
    ''' Next local port to try for an outgoing ClsUdpSend; GetUdp advances it and wraps it back to
    ''' 21000 once it passes 21096.
    ''' </summary>
    Dim ComPort As Integer = 21000

    ''' <summary>
    ''' ReceiveMessages listens for the centrals' own messages on this port, which Timer1_Tick
    ''' binds.
    ''' </summary>
    Const ServerPort As Integer = 21099

    Dim Conectado As Boolean = False
    ''' <summary>
    ''' Starts as yesterday so the first TimServer tick writes the date file, provided TipoCuenta is
    ''' above 10 by then.
    ''' </summary>
    Dim LastDate As Date = Date.Today.AddDays(-1)
    ''' <summary>
    ''' Any value outside 0–23 differs from Date.Now.Hour, so the first TimServer tick always
    ''' fetches and sends the weather.
    ''' </summary>
    Dim LastHour As Integer = 200
    ''' <summary>
    ''' Kept parallel to IpDir: cargarXml adds a central and its IP together, so IpDir.IndexOf(ip)
    ''' is the index of that central here.
    ''' </summary>
    Public Centrales As New List(Of Central)
    Public IpDir As New List(Of String)

    Dim Paquetes As New List(Of ClsUdpSend)
    Dim EnviandoAlar As Boolean
    Public receivingUdpClient As UdpClient
    Public RemoteIpEndPoint As IPEndPoint = New IPEndPoint(System.Net.IPAddress.Any, ServerPort)
    Public ThreadReceive As Thread
    Const LstPack As Byte = 1
    Dim Service As New ServiceWeb.IpGetSoapClient
    ''' <summary>
    ''' Stays -1 until ActualizarIp stores a web-service result other than 10; it gates the date
    ''' file and is written to info.dat.
    ''' </summary>
    Dim TipoCuenta As Integer = -1
    ''' <summary>
    ''' Comma-separated processor IDs, sent with every UpdateUserIp call so the account is tied to
    ''' this machine.
    ''' </summary>
    Dim cpu_ids As String = ""

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' get the processor information
        Dim scope = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & "." & "\root\cimv2")
        ' Each processor adds ", " and its ID, so the leading two characters are dropped below;
        ' with no processors the string stays empty.
        Dim processors = scope.ExecQuery(
            "Select * from Win32_Processor")
        For Each processor In processors
            cpu_ids &= ", " & processor.ProcessorId
        Next
        If cpu_ids.Length > 0 Then cpu_ids = cpu_ids.Substring(2)

        ' A failed check and a freshly written license both return False, so the form closes;
        ' Loged is set first so nothing prompts for login during closing.
        If Not Licencia() Then
            Loged = True
            Me.Close()
            Exit Sub
        End If

        Dim fi As New System.IO.FileInfo("C:\inetpub\wwwroot\bin\CylaRa.dll")

        If fi.Exists Then
            ' The web library is overwritten from the install folder when it is older than a fixed
            ' cutoff date; without admin rights the copy throws and only a message is shown.
            If fi.LastWriteTime < New DateTime(2018, 12, 28) Then
                Try
                    MessageBox.Show("Version liberia desactualiada" & vbCrLf & "intentando actualizar (Administrador requerido)", "Actualziacion necesaria", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    File.Copy(InstallFolder & "\CylaRa.dll", "C:\inetpub\wwwroot\bin\CylaRa.dll", True)
                    Txt_Add("Actualizado Correcto")
                Catch ex As Exception
                    MessageBox.Show("FALLO AL ACTUALIZARPor favor este programa como administrador tras reiniciar su servidor", "Actualziacion necesaria", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End If

        End If

        Dim Di As New System.IO.DirectoryInfo("C:\Users\Public\Documents\log")
        If Not Di.Exists Then Di.Create()

        ' The only setting kept here is the weather file path, read as its first line;
        ' GuardarConfiguracion writes it back.
        If File.Exists("C:\Users\Public\Documents\log\AppData.cfg") Then
            Dim sr As New StreamReader("C:\Users\Public\Documents\log\AppData.cfg")
            Meteo.FileMeteo = sr.ReadLine
            sr.Close()
        End If

        Dim fi2 As New FileInfo("C:\Users\Public\Documents\log\ConfigConModBus.cfg")
        ' Default Modbus configuration copied once, before ComAnalizador.Inicio reads it.
        If Not fi2.Exists Then
            System.IO.File.Copy(InstallFolder & "\ConfigConModBus.cfg", "C:\Users\Public\Documents\log\ConfigConModBus.cfg", True)
        End If

        If Not My.Computer.FileSystem.FileExists("C:\Users\Public\Documents\Conf.accdb") Then
            Try
                My.Computer.FileSystem.CopyFile(InstallFolder & "\Conf.accdb", "C:\Users\Public\Documents\Conf.accdb")
            Catch
                ' End stops the whole process at once, since nothing else can run without the
                ' configuration database.
                MessageBox.Show("Error generando Conf.accdb")
                End
            End Try

        End If

        ' The order matters: centrals and their MQTT topics come first, then push devices, then
        ' the meter polling that sets SlaveNumber for MenuEnergia, and ActualizarIp needs the Mail
        ' and Pass that Licencia read.
        cargarXml()
        AndroidDvLoad()
        ComAnalizador.Inicio(Me)
        MenuEnergia()
        ActualizarIp()

        ' Started last, after cargarXml has filled MQTT.PasarelaMqtt.
        MQTT.Iniciar(Me)

    End Sub
    ''' <summary>One Energia item per meter that ConfigConModBus.cfg names; the polling thread creates the meters.</summary>
    Private Sub MenuEnergia()
        For i As Integer = 0 To ComAnalizador.SlaveNumber - 1
            ' MnuAnalizador_Click parses the index back out of this text, so the caption format
            ' must stay "Analizador N".
            Dim mnu As New ToolStripMenuItem("Analizador " + i.ToString)
            AddHandler mnu.Click, AddressOf MnuAnalizador_Click
            MnuEnergia.DropDownItems.Add(mnu)
        Next
    End Sub
    Public Sub GuardarConfiguracion()
        ' Overwrites AppData.cfg with a single line, the format Form1_Load reads back.
        Dim Handler As New StreamWriter("C:\Users\Public\Documents\log\AppData.cfg")
        Handler.WriteLine(Meteo.FileMeteo)
        Handler.Close()
    End Sub
    Public Sub CrearLicencia(ByVal mail As String, ByVal pass As String)
        ' Any older key file is deleted first so the three lines below fully replace it.
        Dim fi As New System.IO.FileInfo("C:\Users\Public\Documents\cav.key")
        If fi.Exists Then
            fi.Delete()
        End If

        Dim Handler As New StreamWriter("C:\Users\Public\Documents\cav.key")
        Dim user As String
        Using (Handler)
            Handler.WriteLine(ClsEncriptar.Encrypt(mail, Key))
            Handler.WriteLine(ClsEncriptar.Encrypt(pass, Key))
            user = Strings.Right(pass, 4) + Strings.Right(mail, 4) + Strings.Left(pass, pass.Length - 4) + Strings.Left(mail, mail.Length - 4)
            Handler.WriteLine(ClsEncriptar.Encrypt(user, Key))
            Handler.Close()
        End Using
    End Sub

    Private Sub StopServer()
        ' Order: MQTT first, then the flags that stop the receive and polling loops, a 4 s pause
        ' for them to notice, then the serial side, and finally closing the UDP client, which
        ' makes the blocking Receive throw so ReceiveMessages leaves its loop.
        If MQTT.Conectado Then MQTT.Cerrar()
        ComAnalizador.ComunicaionOK = False
        Conectado = False
        Thread.Sleep(4000)
        ComAnalizador.StopCom()
        If Not IsNothing(receivingUdpClient) Then receivingUdpClient.Close()
    End Sub
    ''' <summary>
    ''' Reading this property can open the login dialog; menu handlers use it as a gate and open
    ''' their form only when it returns True.
    ''' </summary>
    Public ReadOnly Property Login As Boolean
        Get

            If Me.Loged Then
                Return True
            Else
                LoginDialog()

                Return Me.Loged
            End If
        End Get
    End Property

    Private Sub LoginDialog()
        Dim ret As DialogResult = LoginForm1.ShowDialog()
        If ret = Windows.Forms.DialogResult.OK Then
            Me.Loged = True
        End If
    End Sub



    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Application.Exit raises FormClosing again (under Mono, for this same form): stop once
        RemoveHandler Me.FormClosing, AddressOf Form1_FormClosing
        StopServer()
        Application.Exit()
    End Sub
    Private Sub MnuAnalizador_Click(sender As Object, e As EventArgs)
        Dim mnu As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        ' Takes the number back out of the caption MenuEnergia built, e.g. "Analizador 2" gives 2.
        Dim Index As Integer = CInt(Replace(mnu.Text, "Analizador ", ""))

        Dim NewForm As New FrmAnalizado
        NewForm.Show()
        ' Init is called after Show, so the form is already visible when it receives its meter
        ' index.
        NewForm.Init(Index)
    End Sub

    Private Function Licencia() As Boolean
        Try
            Dim fi As New System.IO.FileInfo("C:\Users\Public\Documents\cav.key")
            Dim user, p_user As String


            ' An existing key file has three encrypted lines: mail, password and the check value
            ' that CrearLicencia builds from them.
            If fi.Exists Then
                Dim Handler As New StreamReader("C:\Users\Public\Documents\cav.key")
                Using (Handler)
                    Mail = ClsEncriptar.Decrypt(Handler.ReadLine, Key)
                    Pass = ClsEncriptar.Decrypt(Handler.ReadLine, Key)
                    p_user = ClsEncriptar.Decrypt(Handler.ReadLine, Key)
                    Handler.Close()
                End Using

                ' Rebuilds the check value with the same rearrangement as CrearLicencia; a
                ' mismatch deletes the file so the next start asks for credentials again.
                user = Strings.Right(Pass, 4) + Strings.Right(Mail, 4) + Strings.Left(Pass, Pass.Length - 4) + Strings.Left(Mail, Mail.Length - 4)

                If p_user <> user Then
                    fi.Delete()
                    Return False
                Else

                    Return True
                End If

            Else
                Dim ret As Integer = -1
                Dim Retry As Integer = 0

                Dim newMail As String = ""
                Dim password As String = ""

                ' A negative result from UpdateUserIp counts as a failed attempt; the dialog
                ' reopens until success or the third failure.
                While ret < 0
                    Dim Fm As New FrmLicencia()
                    Dim dlgret As DialogResult = Fm.ShowDialog()
                    newMail = Fm.TxtMail.Text
                    password = Fm.TxtPass.Text
                    ret = Service.UpdateUserIp(newMail, password, cpu_ids)
                    If ret < 0 Then
                        Retry += 1
                        If Retry > 2 Then
                            MessageBox.Show("Error en cuenta", "Error", MessageBoxButtons.OK)
                            Return False
                        End If

                    End If
                End While

                ' The key file is written only after the service accepts the account, but False is
                ' still returned, so this run closes and the next start validates the new file.
                CrearLicencia(newMail, password)

                Return False
            End If

        Catch ex As Exception
            Return False

        End Try
    End Function

    Private Sub Restaurar_Click(sender As Object, e As EventArgs)
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub

    Private Sub AcercaDe_Click(sender As Object, e As EventArgs)
        Dim FrmAbout As New FrmAboutvb()
        FrmAbout.ShowDialog()
    End Sub
    Private Function GetUdp(ByVal OnlyWrite As Boolean) As ClsUdpSend
        Dim udp As New ClsUdpSend()

        ' The wrap is checked before use, so the candidate passed to Iniciar is never above 21096;
        ' ComPort then moves one past the port the client actually took.
        If ComPort > 21096 Then ComPort = 21000
        ComPort = udp.Iniciar(OnlyWrite, ComPort)
        ComPort = udp.Port + 1

        Return udp
    End Function

    ''' <summary>
    ''' Attached in ReceiveMessages to each ClsUdpSend that forwards a user packet, and logs the
    ''' central it went to.
    ''' </summary>
    Public Sub UserPacketCompleted(ByRef Udp As ClsUdpSend)
        Txt_Add("Paquete entregado " + Udp.ce.Name)


    End Sub
    ''' <summary>
    ''' Runs on ThreadReceive and blocks in Receive; each datagram is matched by prefix or suffix,
    ''' and only senders whose IP is in IpDir get an answer.
    ''' </summary>
    Public Sub ReceiveMessages()

        Conectado = True
        While Conectado
            Try
                ' Receive fills RemoteIpEndPoint with the sender, which is how the reply finds its
                ' central.
                Dim receiveBytes As [Byte]() = Me.receivingUdpClient.Receive(Me.RemoteIpEndPoint)

                If (receiveBytes.Length > 0) Then
                    Dim remoteIp As String = Me.RemoteIpEndPoint.Address.ToString()
                    Dim recibido As String = Encoding.UTF8.GetString(receiveBytes)

                    ' Byte 6 is the alarm number, 1-based into the central's Alarmas list; the
                    ' reply echoes it so the central knows which alarm was acknowledged.
                    If recibido.StartsWith("ALARMA") AndAlso receiveBytes.Length > 6 Then
                        If (Me.IpDir.Contains(remoteIp)) Then

                            Dim con As Central = Me.Centrales(Me.IpDir.IndexOf(remoteIp))
                            Dim cmd(5) As Byte

                            cmd(0) = &H41
                            cmd(1) = &H6C
                            cmd(2) = &H6D
                            cmd(3) = &H4F
                            cmd(4) = &H6B
                            cmd(5) = receiveBytes(6) ' alarma ID

                            cmd = con.CompletarTrama(cmd)
                            Dim UdpEnvio As ClsUdpSend = GetUdp(True)
                            UdpEnvio.SendTrama(con, cmd)


                            Dim Nombre As String = "Alarma no identificada"
                            ' Alarm 3 names Alarmas(2); number 0, or a number past the list, keeps
                            ' the "no identificada" text.
                            If receiveBytes(6) > 0 AndAlso con.Alarmas.Count > receiveBytes(6) - 1 Then Nombre = con.Alarmas(receiveBytes(6) - 1).Nombre

                            If receiveBytes(6) > 0 AndAlso con.Alarmas.Count > receiveBytes(6) - 1 AndAlso con.Alarmas(receiveBytes(6) - 1).Sonido > 0 Then
                                ' A push is sent only for a known alarm with a sound other than 0.
                                ComFirebase.EnvioAlarmas(Nombre, con.Alarmas(receiveBytes(6) - 1).Sonido)
                            End If
                            Txt_Add("Alarma " + receiveBytes(6).ToString() + " -> " + con.Name)
                            Txt_AlmAdd(Nombre + " -> " + con.Name)

                            MQTT.PublicarMqtt("Alarma", Encoding.UTF8.GetBytes(Nombre))

                        End If

                    ElseIf recibido.StartsWith("TESCOM") Then

                        ' Answered with a fixed five-byte frame and nothing else; it is not
                        ' logged.
                        If (Me.IpDir.Contains(remoteIp)) Then

                            Dim con As Central = Me.Centrales(Me.IpDir.IndexOf(remoteIp))
                            Dim cmd(4) As Byte

                            cmd(0) = &H43
                            cmd(1) = &H4F
                            cmd(2) = &H4D
                            cmd(3) = &H4F
                            cmd(4) = &H4B

                            cmd = con.CompletarTrama(cmd)
                            Dim UdpEnvio As ClsUdpSend = GetUdp(True)
                            UdpEnvio.SendTrama(con, cmd)
                        End If

                    ElseIf recibido.EndsWith("PK") AndAlso receiveBytes.Length > 12 Then

                        ' Byte 11 of the packet is echoed in the acknowledgement.
                        If (Me.IpDir.Contains(remoteIp)) Then

                            Dim con As Central = Me.Centrales(Me.IpDir.IndexOf(remoteIp))
                            Dim cmd(15) As Byte

                            cmd(0) = &H55
                            cmd(1) = &H73
                            cmd(2) = &H65
                            cmd(3) = &H50
                            cmd(4) = &H61
                            cmd(5) = receiveBytes(11)

                            cmd = con.CompletarTrama(cmd)
                            Dim UdpEnvio As ClsUdpSend = GetUdp(True)
                            UdpEnvio.SendTrama(con, cmd)


                            Txt_Add("Recibido paquete  " + con.Name)

                            ' A value of 255 in byte 12 marks a packet to relay: its first ten
                            ' bytes go to every other central, never back to the one that sent it.
                            If receiveBytes(12) = 255 Then
                                MQTT.PublicarMqtt("User Packet", receiveBytes)

                                ' Walks IpDir by Centrales' indexes, which holds because cargarXml
                                ' fills both lists together.
                                For i As Integer = 0 To Centrales.Count - 1
                                    If (Me.IpDir(i) <> remoteIp) Then

                                        Dim conUp As Central = Me.Centrales(i)
                                        Dim cmdUp(16) As Byte

                                        cmdUp(0) = &H55
                                        cmdUp(1) = &H53
                                        cmdUp(2) = &H45
                                        cmdUp(3) = &H50
                                        cmdUp(4) = &H41
                                        ' Frame layout: five header bytes, LstPack, then the ten
                                        ' relayed bytes at positions 6–15.
                                        cmdUp(5) = LstPack

                                        For j As Integer = 0 To 9
                                            cmdUp(6 + j) = receiveBytes(j)
                                        Next

                                        cmdUp = conUp.CompletarTrama(cmdUp)
                                        ' Built with OnlyWrite False, unlike the acknowledgements,
                                        ' and hooked to UserPacketCompleted so delivery shows in
                                        ' the log.
                                        Dim UdpReenvio As ClsUdpSend = GetUdp(False)

                                        AddHandler UdpReenvio.UserPacketCompleted, AddressOf UserPacketCompleted

                                        UdpReenvio.SendTrama(conUp, cmdUp)
                                    Else

                                    End If

                                Next

                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                Me.receivingUdpClient.Close()
                Conectado = False
            End Try
        End While

    End Sub
    ''' <summary>
    ''' Asks the web service for the current public IP and shows it; on failure it returns the last
    ''' known value and leaves the label as it was.
    ''' </summary>
    Private Function ComprobarIp() As String

        Try
            Ip = Service.IpActual()
            LblIp.Text = Ip

            Return Ip

        Catch ex As Exception
            Return Ip

        End Try



    End Function

    Private Sub ActualizarIp()
        Try
            'Actualizar Ip del usuario

            Dim Ret As Integer = Service.UpdateUserIp(Mail, Pass, cpu_ids)
            ' The condition is Ret <> 10, so a result of exactly 10 leaves TipoCuenta and info.dat
            ' untouched.
            If Ret > 10 Or Ret < 10 Then
                ' Messages are logged only on a change of account type; -11 logs both lines, since
                ' it is also below -10.
                If TipoCuenta <> Ret Then

                    TipoCuenta = Ret
                    If TipoCuenta = -11 Then Txt_Add("LICENCIA ACTIVA EN OTRO PC!!!")
                    If TipoCuenta < -10 Then Txt_Add("LICENCIA NO VALIDA!!!")
                End If
                Dim done As Boolean = False

                Dim i As Integer = 0
                ' Up to three attempts 150 ms apart, in case info.dat is briefly locked.
                While done = False And i < 3
                    done = CreaInfoFile()
                    If done = False Then Thread.Sleep(150)
                    i += 1
                End While



            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Restarts the listener whenever it is down: at start-up, after a receive error and after
    ''' StopServer. Binding fails while another process holds the port, which only logs a message.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Try
            If Not Conectado Then

                Me.receivingUdpClient = New UdpClient(ServerPort)
                Me.ThreadReceive = New Thread(New ThreadStart(AddressOf Me.ReceiveMessages))
                Me.ThreadReceive.Start()

            Else

            End If

        Catch ex As Exception
            Txt_Add("Error apertura puerto de escucha, ¿Desactivo el servicio?")


        End Try

    End Sub
    Private Sub CreaDateFile()
        Dim Handler As StreamWriter

        Try
            ' The day is stored encrypted with the license key; on any failure LastDate goes back
            ' to yesterday so the next TimServer tick tries again.
            Dim l_date As String = ClsEncriptar.Encrypt(Date.Today.ToString(), Key)

            Handler = New IO.StreamWriter("C:\Users\Public\Documents\log\dt.dte")
            Using Handler
                Handler.WriteLine(l_date)
                Handler.Close()
            End Using
            LastDate = Date.Today
        Catch ex As Exception
            If Not IsNothing(Handler) Then Handler.Close()
            LastDate = Date.Today.AddDays(-1)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the Meteo strings into one 15-byte frame and sends it to every central; a field that
    ''' does not parse keeps 0.
    ''' </summary>
    Public Sub SendMeteo()

        Dim OrtoH As Byte
        Dim OrtoM As Byte
        Dim OcasoH As Byte
        Dim OcasoM As Byte
        Dim temp As SByte
        Dim humedad As Byte
        Dim DirViento As Byte
        Dim VelocidadViento As Byte
        Dim Precipitacion As Byte
        Dim PrecipitacionTotal As Short

        Dim hold As String
        ' Sunrise and sunset are read as "HHxMM" style text: for "07:45" the left two give hour 7
        ' and the right two give minute 45.
        hold = Strings.Left(Meteo.orto, 2)
        If IsNumeric(hold) Then OrtoH = CByte(hold)

        hold = Strings.Right(Meteo.orto, 2)
        If IsNumeric(hold) Then OrtoM = CByte(hold)

        hold = Strings.Left(Meteo.ocaso, 2)
        If IsNumeric(hold) Then OcasoH = CByte(hold)

        hold = Strings.Right(Meteo.ocaso, 2)
        If IsNumeric(hold) Then OcasoM = CByte(hold)

        If IsNumeric(Meteo.temperatura) Then temp = CSByte(Meteo.temperatura)


        If IsNumeric(Meteo.humedad_relativa) Then humedad = CByte(Meteo.humedad_relativa)

        ' Spanish and English compass letters share codes 1–8 (SO/SW 6, O/W 7, NO/NW 8); an
        ' unknown or empty direction is sent as north.
        Select Case Meteo.VientoDir
            Case "N"
                DirViento = 1
            Case "NE"
                DirViento = 2
            Case "E"
                DirViento = 3
            Case "SE"
                DirViento = 4
            Case "S"
                DirViento = 5
            Case "SO"
                DirViento = 6
            Case "SW"
                DirViento = 6
            Case "O"
                DirViento = 7
            Case "W"
                DirViento = 7
            Case "NO"
                DirViento = 8
            Case "NW"
                DirViento = 8
            Case Else
                DirViento = 1

        End Select

        ' Speeds above 255 are clamped to 255 to fit one byte.
        If IsNumeric(Meteo.WindSpeed) Then
            Dim aux As Integer = Meteo.WindSpeed
            If Meteo.WindSpeed > 255 Then
                VelocidadViento = 255
            Else
                VelocidadViento = aux

            End If
        End If

        If IsNumeric(Meteo.precipitacion) Then

            ' Sent in tenths: "1,5" becomes 1.5, then 15; anything over 25.5 is clamped to 255.
            Dim aux As Double = Val(Replace(Meteo.precipitacion, ",", "."))
            aux *= 10
            If aux > 255 Then
                aux = 255
            End If
            Precipitacion = CByte(aux)
        End If

        ' Clamped to 255 before the narrowing on frame byte 13.
        If Meteo.PrecipitacionTotal > 255 Then
            PrecipitacionTotal = 255
        Else
            PrecipitacionTotal = CByte(Meteo.PrecipitacionTotal)
        End If

        For i As Integer = 0 To Centrales.Count - 1
            Dim con As Central = Me.Centrales(i)
            Dim cmd(14) As Byte

            cmd(0) = &H4D
            cmd(1) = &H45
            cmd(2) = &H54
            cmd(3) = &H45
            cmd(4) = &H4F
            cmd(5) = OcasoH
            cmd(6) = OcasoM
            cmd(7) = OrtoH
            cmd(8) = OrtoM
            cmd(9) = humedad
            cmd(10) = DirViento
            cmd(11) = VelocidadViento
            cmd(12) = Precipitacion
            cmd(13) = CByte(PrecipitacionTotal)
            ' The signed temperature goes out as its two's-complement byte: -5 And &HFF gives 251.
            cmd(14) = CByte(temp And &HFF)


            cmd = con.CompletarTrama(cmd)
            Dim UdpEnvio As ClsUdpSend = GetUdp(False)
            UdpEnvio.SendTrama(con, cmd)
        Next


    End Sub
    Private Sub TimServer_Tick(sender As Object, e As EventArgs) Handles TimServer.Tick

        ' Only the day of the month is compared, so the date file is rewritten once per day
        ' change, and only for account types above 10.
        If LastDate.Day <> Date.Today.Day And TipoCuenta > 10 Then
            CreaDateFile()
        End If

        Dim hour As Integer = Date.Now.Hour
        ' Weather is fetched and sent once each time the hour changes.
        If LastHour <> hour Then
            LastHour = hour
            Meteo.GetMeteo()
            SendMeteo()
        End If

        Dim Min As Integer = Date.Now.Minute
        ' Public IP check at minute 8 of each hour.
        If Min = 8 Then
            ComprobarIp()
        End If
        ' On each quarter hour: account refresh, then both history files, each retried up to 10
        ' times 200 ms apart while they return False.
        If Min = 0 Or Min = 15 Or Min = 30 Or Min = 45 Then
            ActualizarIp()
            Dim done As Boolean = False

            Dim retry As Integer = 0
            While done = False And retry < 10
                done = CreaHistorico()
                If done = False Then
                    retry += 1
                    Thread.Sleep(200)
                End If

            End While

            done = False
            retry = 0
            While done = False And retry < 10
                done = CreaHistoricoAnalizadores()
                If done = False Then
                    retry += 1
                    Thread.Sleep(200)
                End If
            End While

        End If


    End Sub

    Public Function CreaHistoricoAnalizadores() As Boolean

        Try
            ' With no meters there is nothing to record, and True stops the caller's retries.
            If ComAnalizador.Analizadores.Count = 0 Then Return True
            Dim doc As New XmlDocument()

            ' The short date with slashes replaced by hyphens, so all of a day's samples go to one
            ' file and a new day starts a fresh file.
            Dim StrDate As String = "Analizador" + Replace(Date.Today.ToShortDateString(), "/", "-")
            Dim filename As String = Ruta + StrDate + ".xml"
            Dim fi As New System.IO.FileInfo(filename)
            ' A missing file is first created as an empty Historicos root in UTF-16, so Load below
            ' always has a document to append to.
            If Not fi.Exists Then
                Dim sw As New StreamWriter(filename, False, Encoding.Unicode)
                Dim xml = "<?xml version='1.0' encoding='utf-16'?>" & vbCr & "<Historicos>" & vbCr & "</Historicos>"
                sw.Write(xml)


                sw.Close()
            End If
            doc.Load(filename)
            Dim root As XmlNode = doc.DocumentElement
            ' Each call appends one Historico element stamped with the current time, holding one
            ' Analizador child per meter.
            Dim historico As XmlNode = doc.CreateElement("Historico")
            Dim attr As XmlAttribute = doc.CreateAttribute("Fecha")
            attr.Value = DateTime.Now.ToString()
            historico.Attributes.Append(attr)
            root.AppendChild(historico)

            For i As Integer = 0 To ComAnalizador.Analizadores.Count - 1
                Dim Analizador As Analizador = ComAnalizador.Analizadores(i)
                Dim nodoAnalizador As XmlNode = doc.CreateElement("Analizador")

                Dim attr2 As XmlAttribute = doc.CreateAttribute("Numero")
                attr2.Value = i
                nodoAnalizador.Attributes.Append(attr2)

                Dim attr3 As XmlAttribute = doc.CreateAttribute("Tipo")
                attr3.Value = CByte(ComAnalizador.Analizadores(i).Tipo)
                nodoAnalizador.Attributes.Append(attr3)

                Dim attr4 As XmlAttribute = doc.CreateAttribute("CURRENT")
                attr4.Value = Analizador.CURRENT
                nodoAnalizador.Attributes.Append(attr4)

                Dim attr5 As XmlAttribute = doc.CreateAttribute("PFACTOR")
                attr5.Value = Analizador.PFACTOR
                nodoAnalizador.Attributes.Append(attr5)

                Dim attr6 As XmlAttribute = doc.CreateAttribute("FREQUENCY")
                attr6.Value = Analizador.FREQUENCY
                nodoAnalizador.Attributes.Append(attr6)

                Dim attr7 As XmlAttribute = doc.CreateAttribute("POWER")
                attr7.Value = Analizador.POWER
                nodoAnalizador.Attributes.Append(attr7)

                Dim attr8 As XmlAttribute = doc.CreateAttribute("VOLTAGE")
                attr8.Value = Analizador.VOLTAGE
                nodoAnalizador.Attributes.Append(attr8)

                Dim attr9 As XmlAttribute = doc.CreateAttribute("VOLTAMPS")
                attr9.Value = Analizador.VOLTAMPS
                nodoAnalizador.Attributes.Append(attr9)


                ' Only this meter type adds the reactive-energy and cosine totals and the
                ' per-phase values.
                If Analizador.Tipo = Analizador.TipoAnalizador.CIRCUITOR_MINI Then

                    Dim attr10inductiva As XmlAttribute = doc.CreateAttribute("INDUCTIVA")
                    attr10inductiva.Value = Analizador.INDUCTIVA
                    nodoAnalizador.Attributes.Append(attr10inductiva)

                    Dim attr11capacitiva As XmlAttribute = doc.CreateAttribute("CAPACITIVA")
                    attr11capacitiva.Value = Analizador.CAPACITIVA
                    nodoAnalizador.Attributes.Append(attr11capacitiva)

                    Dim attr12coseno As XmlAttribute = doc.CreateAttribute("COSENO")
                    attr12coseno.Value = Analizador.COSENO
                    nodoAnalizador.Attributes.Append(attr12coseno)


                    ' Phases 0, 1 and 2 are named R, S and T in the attribute names, e.g. "VOLT-S"
                    ' holds VOLT(1).
                    For indexFase = 0 To 2
                        Dim faseNombre As Char
                        Select Case indexFase
                            Case 0
                                faseNombre = "R"c
                            Case 1
                                faseNombre = "S"c
                            Case 2
                                faseNombre = "T"c
                        End Select
                        Dim attr100 As XmlAttribute = doc.CreateAttribute("VOLT-" & faseNombre)
                        attr100.Value = Analizador.VOLT(indexFase)
                        nodoAnalizador.Attributes.Append(attr100)

                        Dim attr101 As XmlAttribute = doc.CreateAttribute("AMP-" & faseNombre)
                        attr101.Value = Analizador.AMP(indexFase)
                        nodoAnalizador.Attributes.Append(attr101)

                        Dim attr102 As XmlAttribute = doc.CreateAttribute("PActiva-" & faseNombre)
                        attr102.Value = Analizador.PActiva(indexFase)
                        nodoAnalizador.Attributes.Append(attr102)

                        Dim attr103 As XmlAttribute = doc.CreateAttribute("PReactiva-" & faseNombre)
                        attr103.Value = Analizador.PReactiva(indexFase)
                        nodoAnalizador.Attributes.Append(attr103)

                        Dim attr104 As XmlAttribute = doc.CreateAttribute("PF-" & faseNombre)
                        attr104.Value = Analizador.PF(indexFase)
                        nodoAnalizador.Attributes.Append(attr104)

                    Next

                End If

                historico.AppendChild(nodoAnalizador)
            Next

            doc.Save(filename)

            Return True

        Catch ex As Exception
            ' Any exception, from a locked file or malformed XML for example, returns False so
            ' TimServer_Tick can retry; nothing is saved in that case.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Pairs centrals with an.Delastrados by position and sends the frame only where the flag is
    ''' True; it stops at the first central beyond the flag list.
    ''' </summary>
    Public Sub FinDeslastre(ByRef an As Analizador)
        Dim index As Integer = 0
        For Each c As Central In Centrales
            If index < an.Delastrados.Count Then
                If an.Delastrados(index) = True Then
                    Dim cmd(4) As Byte

                    cmd(0) = &H44
                    cmd(1) = &H45
                    cmd(2) = &H53
                    cmd(3) = &H4F
                    cmd(4) = &H46
                    cmd = c.CompletarTrama(cmd)
                    Dim UdpEnvio As ClsUdpSend = GetUdp(False)
                    ' Waits for the reply; only an exact "COMPLETED" is logged, and any other
                    ' answer is ignored.
                    Dim result As Byte() = UdpEnvio.SendRecvTrama(c, cmd)
                    Dim recibido As String = System.Text.Encoding.ASCII.GetString(result)

                    If (recibido = "COMPLETED") Then
                        Txt_Add("Finalizado Delastre -" + c.Name)
                        Txt_AlmAdd("Finalizado Delastre -" + c.Name)
                    End If
                End If
            Else
                Return
            End If
            index += 1
        Next
    End Sub
    ''' <summary>
    ''' Same walk as FinDeslastre; the frame differs only in its last header byte.
    ''' </summary>
    Public Sub InicioDeslastre(ByRef An As Analizador)
        Dim index As Integer = 0
        For Each c As Central In Centrales
            If index < An.Delastrados.Count Then
                If An.Delastrados(index) = True Then
                    Dim cmd(4) As Byte

                    cmd(0) = &H44
                    cmd(1) = &H45
                    cmd(2) = &H53
                    cmd(3) = &H4F
                    cmd(4) = &H4E
                    cmd = c.CompletarTrama(cmd)
                    Dim UdpEnvio As ClsUdpSend = GetUdp(False)
                    Dim result As Byte() = UdpEnvio.SendRecvTrama(c, cmd)
                    Dim recibido As String = System.Text.Encoding.ASCII.GetString(result)

                    If (recibido = "COMPLETED") Then
                        Txt_Add("Iniciado Delastre -" + c.Name)
                        Txt_AlmAdd("Iniciado Delastre -" + c.Name)
                    End If
                End If
            Else
                Return
            End If
            index += 1
        Next

    End Sub

    ''' <summary>
    ''' Polls every central first and writes the file only after all of them have answered, so a
    ''' failed poll leaves the day's file unchanged.
    ''' </summary>
    Public Function CreaHistorico() As Boolean

        Try
            Dim doc As New XmlDocument()
            Dim StrDate As String = Replace(Date.Today.ToShortDateString(), "/", "-")
            Dim filename As String = Ruta + StrDate + ".xml"
            Dim fi As New System.IO.FileInfo(filename)
            Dim Sensores As New Dictionary(Of String, List(Of Short))

            For Each c As Central In Centrales

                Dim cmd(3) As Byte

                cmd(0) = &H45
                cmd(1) = &H45
                cmd(2) = &H53
                cmd(3) = &H45

                cmd = c.CompletarTrama(cmd)
                Dim UdpEnvio As ClsUdpSend = GetUdp(False)
                Dim result As Byte() = UdpEnvio.SendRecvTrama(c, cmd)

                Dim val As New List(Of Short)

                ' The first four reply bytes are skipped; the rest are little-endian pairs, each
                ' byte stored one higher unless it is 255. Bytes 0x0B, 0x02 give 10 and 1, so 1<<8
                ' Or 10 = 266; bytes 0xFF, 0xFF give -1.
                Dim index As Integer = 4
                While index < result.Length
                    Dim dat1 As Short = result(index) And &HFF

                    If dat1 < 255 Then dat1 -= 1
                    index += 1
                    Dim dat2 As Short = result(index)
                    If dat2 < 255 Then dat2 -= 1
                    dat2 = dat2 << 8
                    index += 1
                    Dim dato As Short = dat2 Or dat1
                    val.Add(dato)
                End While
                ' Keyed by IP, so two centrals with the same IP make Add throw and the method
                ' return False.
                Sensores.Add(c.Ip, val)
            Next
            If Not fi.Exists Then
                Dim sw As New StreamWriter(filename, False, Encoding.Unicode)
                Dim xml = "<?xml version='1.0' encoding='utf-16'?>" & vbCr & "<Historicos>" & vbCr & "</Historicos>"
                sw.Write(xml)


                sw.Close()
            End If
            doc.Load(filename)
            Dim root As XmlNode = doc.DocumentElement
            Dim historico As XmlNode = doc.CreateElement("Historico")
            Dim attr As XmlAttribute = doc.CreateAttribute("Fecha")
            attr.Value = DateTime.Now.ToString()
            historico.Attributes.Append(attr)
            root.AppendChild(historico)

            For Each k As KeyValuePair(Of String, List(Of Short)) In Sensores
                Dim nodoCentral As XmlNode = doc.CreateElement("Central")
                Dim attr2 As XmlAttribute = doc.CreateAttribute("IP")
                attr2.Value = k.Key
                nodoCentral.Attributes.Append(attr2)

                For i As Integer = 0 To k.Value.Count - 1
                    Dim Sensor As XmlNode = doc.CreateElement("Sensor")
                    Dim attr4 As XmlAttribute = doc.CreateAttribute("Index")
                    Dim attr3 As XmlAttribute = doc.CreateAttribute("Value")

                    attr4.Value = i
                    attr3.Value = k.Value.Item(i).ToString()
                    Sensor.Attributes.Append(attr3)
                    Sensor.Attributes.Append(attr4)
                    nodoCentral.AppendChild(Sensor)

                Next
                historico.AppendChild(nodoCentral)
            Next
            If Not IsNothing(MQTT.SensorValue) Then
                Dim nodoCentral As XmlNode = doc.CreateElement("Central")
                Dim attr2 As XmlAttribute = doc.CreateAttribute("IP")
                attr2.Value = "255.255.255.1"
                nodoCentral.Attributes.Append(attr2)

                For i As Integer = 0 To MQTT.SensorValue.Count - 1
                    Dim Sensor As XmlNode = doc.CreateElement("Sensor")
                    Dim attr4 As XmlAttribute = doc.CreateAttribute("Index")
                    Dim attr3 As XmlAttribute = doc.CreateAttribute("Value")

                    attr4.Value = i
                    attr3.Value = MQTT.SensorValue.ElementAt(i).Value.ToString
                    Sensor.Attributes.Append(attr3)
                    Sensor.Attributes.Append(attr4)
                    nodoCentral.AppendChild(Sensor)

                Next
                historico.AppendChild(nodoCentral)
            End If
            doc.Save(filename)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub ModbusToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ModbusToolStripMenuItem.Click
        If Login Then
            Dim FrmComModbus As New FrmComAnalizador
            FrmComModbus.ShowDialog()
        End If

    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs)
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()

    End Sub

    Private Sub LogToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LogToolStripMenuItem.Click
        If Not Loged Then LoginDialog()
    End Sub

    Delegate Sub SetTextCallback(ByVal [text] As String)

    Public Sub Txt_Add(ByVal Val As String)
        ' Background threads such as ReceiveMessages call this, so the call is marshalled to the
        ' UI thread first.
        If Me.TxtCom.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf Txt_Add)
            Me.Invoke(d, New Object() {Val})
        Else

            Dim final As String = Date.Now.ToShortTimeString + " - " + Val + vbCrLf

            ' Keeps roughly the last 20 lines: InStr gives the 1-based position of the first CR,
            ' so Remove(0, Index + 1) drops the first line through its LF.
            If TxtCom.Lines.Count > 20 Then
                Dim Index As Integer = InStr(1, TxtCom.Text, vbCrLf)
                TxtCom.Text = TxtCom.Text.Remove(0, Index + 1) + final
            Else
                TxtCom.Text += final

            End If

        End If

    End Sub
    Public Sub Txt_AlmAdd(ByVal Val As String)
        If Me.TxtAlarmas.InvokeRequired Then
            Dim d As New SetTextCallback(AddressOf Txt_AlmAdd)
            Me.Invoke(d, New Object() {Val})
        Else

            Dim final As String = Date.Now.ToShortTimeString + " - " + Val + vbCrLf


            ' Same rolling log with a 50-line limit; here Remove(0, Index) cuts up to and
            ' including the first CR.
            If TxtAlarmas.Lines.Count > 50 Then
                Dim Index As Integer = InStr(1, TxtAlarmas.Text, vbCrLf)
                TxtAlarmas.Text = TxtAlarmas.Text.Remove(0, Index) + final
            Else
                TxtAlarmas.Text += final

            End If

        End If

    End Sub

    Private Sub MnuCentrales_Click(sender As Object, e As EventArgs) Handles MnuCentrales.Click
        If Login Then
            Dim frm As New FrmCentrales()
            frm.ShowDialog()
        End If

    End Sub

    Private Sub ConfigurarToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigurarToolStripMenuItem.Click
        If Login Then
            Dim FrmUserEdit As New FrmUserEdit()
            FrmUserEdit.ShowDialog()

        End If
    End Sub

    ''' <summary>
    ''' Only clears the flag; the next menu that reads Login asks again.
    ''' </summary>
    Private Sub CerrarSesionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CerrarSesionToolStripMenuItem.Click
        Me.Loged = False
    End Sub

    ''' <summary>
    ''' Writes Centrales to Inst.xml: the element of a central still listed stays as it is, with its
    ''' children; that of a removed one goes, and a new one gets its own Central element.
    ''' </summary>
    Public Sub SalvarCentrales()
        ' The same file cargarXml reads, so a save followed by cargarXml reloads the current list.
        Const Archivo As String = "C:\inetpub\wwwroot\App_Data\Inst.xml"
        Dim doc As New XmlDocument()
        If File.Exists(Archivo) Then doc.Load(Archivo) Else doc.AppendChild(doc.CreateElement("Instalacion"))
        ' Starts as a copy of Centrales; centrals already present in the file are crossed off, and
        ' those left are added at the end.
        Dim nuevas As New List(Of Central)(Centrales)
        ' ToList takes a snapshot, because nodes are removed while looping and the live node list
        ' would shift under the loop.
        For Each nodo As XmlElement In doc.GetElementsByTagName("Central").Cast(Of XmlElement).ToList()
            ' Matched on name, IP and port together; if two elements match the same central, the
            ' first keeps it and the second is removed as gone.
            Dim cen As Central = nuevas.FirstOrDefault(Function(c) c.Name = nodo.GetAttribute("Nombre") And c.Ip = nodo.GetAttribute("IP") And c.Port.ToString = nodo.GetAttribute("Puerto"))
            If Not IsNothing(cen) Then
                nuevas.Remove(cen)
            ElseIf {"Nombre", "IP", "Puerto", "Key", "Seguridad"}.All(AddressOf nodo.HasAttribute) Then
                ' a central that cargarXml listed and that is gone from Centrales
                nodo.ParentNode.RemoveChild(nodo)
            End If
        Next
        For Each cen As Central In nuevas
            Dim nodo As XmlElement = doc.CreateElement("Central")
            nodo.SetAttribute("Nombre", cen.Name)
            nodo.SetAttribute("IP", cen.Ip)
            nodo.SetAttribute("Puerto", cen.Port.ToString)
            ' A central without a password gets an empty Key so cargarXml, which needs all five
            ' attributes, does not skip it.
            nodo.SetAttribute("Key", If(cen.Pass, ""))
            nodo.SetAttribute("Seguridad", cen.ConexionSegura.ToString)
            nodo.SetAttribute("grupo", cen.Grupo.ToString)
            doc.DocumentElement.AppendChild(nodo)
        Next
        doc.Save(Archivo)
    End Sub

    Private Sub PushToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PushToolStripMenuItem.Click
        If Login Then
            Dim frm As New FrmPush()
            frm.ShowDialog()
        End If
    End Sub
    Private Sub MnuMeteo_Click(sender As Object, e As EventArgs) Handles MnuMeteo.Click
        If Login Then
            Dim frm As New FrmMeteo()
            frm.ShowDialog()
        End If
    End Sub

    Private Sub AcercaDeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles mnuAcercaDe.Click
        Dim FrmAbout As New FrmAboutvb()
        FrmAbout.ShowDialog()

    End Sub

    ''' <summary>
    ''' Rebuilds Centrales and IpDir from Inst.xml; every child element is numbered per kind within
    ''' the central that comes before it.
    ''' </summary>
    Public Sub cargarXml()

        IpDir.Clear()
        Centrales.Clear()

        Dim fi As New System.IO.FileInfo("C:\inetpub\wwwroot\App_Data\Inst.xml")
        Dim Num_Central As Integer = -1
        Dim Num_circ As Integer = -1
        Dim Num_cons As Integer = -1
        Dim Num_Cond As Integer = -1
        Dim Num_scene As Integer = -1
        Dim Num_fun As Integer = -1
        Dim Num_comands As Integer = -1

        If fi.Exists Then
            Using reader As XmlTextReader = New XmlTextReader("C:\inetpub\wwwroot\App_Data\Inst.xml")
                ' No resolver, so external entities and DTDs in the file are not fetched.
                reader.XmlResolver = Nothing
                While reader.Read()
                    ' Name matches end tags too, but they carry no attributes, so GetAttribute
                    ' returns Nothing and the checks below skip them.
                    Select Case reader.Name
                        Case "Central"
                            Dim Nombre As String = reader.GetAttribute("Nombre")
                            Dim Puerto As String = reader.GetAttribute("Puerto")
                            Dim Key As String = reader.GetAttribute("Key")
                            Dim Seguridad As String = reader.GetAttribute("Seguridad")
                            Dim IpCentral As String = reader.GetAttribute("IP")

                            ' A Central element missing any of the five attributes is ignored; its
                            ' child elements then count under the previous central.
                            If Not (IsNothing(Nombre) Or IsNothing(IpCentral) Or IsNothing(Puerto) Or IsNothing(Key) Or IsNothing(Seguridad)) Then
                                Dim grupo As String = reader.GetAttribute("grupo")
                                If IsNothing(grupo) Then grupo = "1"

                                Num_Central += 1
                                ' Counters restart at -1 for each central, so its first circuit,
                                ' setpoint and so on get index 0.
                                Num_circ = -1
                                Num_cons = -1
                                Num_Cond = -1
                                Num_scene = -1
                                Num_fun = -1
                                Num_comands = -1
                                Dim Sec As Boolean = CBool(Seguridad)
                                Dim cen As New Central(Nombre, IpCentral, CInt(Puerto), Key, Sec, CInt(grupo))
                                cen.Alarmas.Clear()
                                Centrales.Add(cen)
                                IpDir.Add(cen.Ip)
                            End If

                        Case "Circuito"

                            Dim nombre As String = reader.GetAttribute("Nombre")
                            If Not IsNothing(nombre) Then
                                Num_circ += 1
                                Dim topic As String = reader.GetAttribute("topic")
                                If Not IsNothing(topic) Then
                                    ' PasarelaMqtt is not cleared here and an existing topic is
                                    ' never replaced, so a topic keeps the indexes of the first
                                    ' load that added it.
                                    If Not MQTT.PasarelaMqtt.ContainsKey(topic) Then
                                        MQTT.PasarelaMqtt.Add(topic, New GaldaroMqtt(GaldaroMqtt.tipos.Circuito, Num_Central, Num_circ, topic))
                                    End If
                                End If

                            End If
                        Case "Sensores"

                        Case "Consigna"
                            Dim nombre As String = reader.GetAttribute("Nombre")

                            If Not IsNothing(nombre) Then
                                Num_cons += 1
                                Dim topic As String = reader.GetAttribute("topic")


                                If Not IsNothing(topic) Then
                                    If Not MQTT.PasarelaMqtt.ContainsKey(topic) Then
                                        MQTT.PasarelaMqtt.Add(topic, New GaldaroMqtt(GaldaroMqtt.tipos.Consigna, Num_Central, Num_cons, topic))
                                    End If
                                End If
                            End If

                        Case "Alarma"

                            Dim nombre As String = reader.GetAttribute("Nombre")
                            Dim sound As String = reader.GetAttribute("Sound")
                            If Not IsNothing(nombre) Then
                                ' Alarms are appended to the central read last, in document order,
                                ' which is the 1-based numbering ReceiveMessages looks up.
                                If Num_Central < Centrales.Count Then
                                    Dim al As New Alarma
                                    al.Nombre = nombre
                                    ' Sound is parsed as a byte and cast to Alarma.Sounds; a
                                    ' non-numeric value throws.
                                    If Not IsNothing(sound) Then al.Sonido = CType(CByte(sound), Alarma.Sounds)
                                    Centrales(Num_Central).Alarmas.Add(al)
                                End If
                            End If

                        Case "Condicionado"
                            Dim nombre As String = reader.GetAttribute("Nombre")

                            If Not IsNothing(nombre) Then
                                Num_Cond += 1
                                Dim topic As String = reader.GetAttribute("topic")

                                If Not IsNothing(topic) Then
                                    If Not MQTT.PasarelaMqtt.ContainsKey(topic) Then
                                        MQTT.PasarelaMqtt.Add(topic, New GaldaroMqtt(GaldaroMqtt.tipos.Condicionado, Num_Central, Num_Cond, topic))
                                    End If
                                End If
                            End If

                        Case "Escenas"

                            Dim nombre As String = reader.GetAttribute("Nombre")
                            If Not IsNothing(nombre) Then
                                Num_scene += 1
                                Dim topic As String = reader.GetAttribute("topic")

                                If Not IsNothing(topic) Then
                                    If Not MQTT.PasarelaMqtt.ContainsKey(topic) Then
                                        MQTT.PasarelaMqtt.Add(topic, New GaldaroMqtt(GaldaroMqtt.tipos.Escena, Num_Central, Num_scene, topic))
                                    End If
                                End If
                            End If
                        Case "UserFuncions"
                            Dim nombre As String = reader.GetAttribute("Nombre")

                            If Not IsNothing(nombre) Then
                                Num_fun += 1
                                Dim topic As String = reader.GetAttribute("topic")

                                If Not IsNothing(topic) Then
                                    If Not MQTT.PasarelaMqtt.ContainsKey(topic) Then
                                        MQTT.PasarelaMqtt.Add(topic, New GaldaroMqtt(GaldaroMqtt.tipos.FuncionEspecial, Num_Central, Num_fun, topic))
                                    End If
                                End If
                            End If

                        Case "Comandos"

                            Dim nombre As String = reader.GetAttribute("Nombre")
                            If Not IsNothing(nombre) Then
                                Num_comands += 1
                                Dim topic As String = reader.GetAttribute("topic")

                                If Not IsNothing(topic) Then
                                    If Not MQTT.PasarelaMqtt.ContainsKey(topic) Then
                                        MQTT.PasarelaMqtt.Add(topic, New GaldaroMqtt(GaldaroMqtt.tipos.Comando, Num_Central, Num_comands, topic))
                                    End If
                                End If
                            End If
                    End Select
                End While
            End Using
        End If
    End Sub

    Public Sub AndroidDvLoad()
        Dim filePath As String = "C:\Users\Public\Documents\log\Push.txt"
        Dim fi As New System.IO.FileInfo(filePath)
        If fi.Exists Then
            Dim Handler As New StreamReader(filePath)
            Using (Handler)
                Dim linea As String = Handler.ReadLine()
                Dim count As Integer
                ' Reads at most six lines, one device per line; count starts at 0 by default.
                While (Not IsNothing(linea)) And (count < 6)
                    ComFirebase.AndroidDv.Add(linea)
                    linea = Handler.ReadLine()
                    count += 1
                End While
                Handler.Close()
            End Using
            ' Firebase is started only when Push.txt exists, so with no registered devices no
            ' pushes are sent.
            ComFirebase.Iniciar(InstallFolder & "\serviceAccountKey.json")
        End If
    End Sub

    Private Function CreaInfoFile() As Boolean

        Dim Handler As StreamWriter

        Try
            ' Two lines, the last known public IP and the account type; False lets ActualizarIp
            ' retry.
            Handler = New IO.StreamWriter("C:\Users\Public\Documents\log\info.dat")
            Using Handler
                Handler.WriteLine(Ip)
                Handler.WriteLine(TipoCuenta.ToString)
                Handler.Close()

                Return True

            End Using
        Catch ex As Exception
            Return False
        End Try


    End Function
    Private Sub PictureBox1_Click(sender As Object, e As EventArgs) Handles PictureBox1.Click
        Dim FrmAbout As New FrmAboutvb()
        FrmAbout.ShowDialog()
    End Sub

    Public Sub SelectComando(ByVal CentralNumber As Byte, ByVal Index As Byte)

        ' An unknown central number is ignored with no message.
        If Me.Centrales.Count <= CentralNumber Then Return
        Dim con As Central = Me.Centrales(CentralNumber)

        Dim cmd(7) As Byte

        cmd(0) = &H43
        cmd(1) = &H4F
        cmd(2) = &H4D
        cmd(3) = &H41
        cmd(4) = &H4E
        cmd(5) = &H44
        cmd(6) = &H4F
        ' Index goes out one higher, so 0 is sent as 1; an Index of 255 cannot be shifted into a
        ' byte and raises an OverflowException.
        cmd(7) = Index + 1

        cmd = con.CompletarTrama(cmd)
        Dim UdpEnvio As ClsUdpSend = GetUdp(False)

        Dim result As Byte() = UdpEnvio.SendRecvTrama(con, cmd)

        Dim recibido As String = System.Text.Encoding.ASCII.GetString(result)

        ' Only an exact "COMPLETED" reply is logged; other replies are dropped.
        If (recibido = "COMPLETED") Then

            Txt_Add("Comando  Seleccionado, Central " & CentralNumber & " Indice " & Index)
        End If

    End Sub
    ''' <summary>
    ''' Same frame shape and reply check as SelectComando, with a different header.
    ''' </summary>
    Public Sub SelectUserFunction(ByVal CentralNumber As Byte, ByVal Index As Byte)

        If Me.Centrales.Count <= CentralNumber Then Return
        Dim con As Central = Me.Centrales(CentralNumber)

        Dim cmd(7) As Byte

        cmd(0) = &H44
        cmd(1) = &H4F
        cmd(2) = &H43
        cmd(3) = &H4F
        cmd(4) = &H4D
        cmd(5) = &H41
        cmd(6) = &H4E
        cmd(7) = Index + 1

        cmd = con.CompletarTrama(cmd)
        Dim UdpEnvio As ClsUdpSend = GetUdp(False)

        Dim result As Byte() = UdpEnvio.SendRecvTrama(con, cmd)

        Dim recibido As String = System.Text.Encoding.ASCII.GetString(result)

        If (recibido = "COMPLETED") Then

            Txt_Add("User Function Seleccionada, Central " & CentralNumber & " Indice " & Index)
        End If

    End Sub

    Public Sub SelectScene(ByVal CentralNumber As Byte, ByVal Index As Byte)

        If Me.Centrales.Count <= CentralNumber Then Return
        Dim con As Central = Me.Centrales(CentralNumber)

        Dim cmd(4) As Byte

        cmd(0) = &H53
        cmd(1) = &H53
        cmd(2) = &H43
        cmd(3) = &H45
        cmd(4) = Index + 1

        cmd = con.CompletarTrama(cmd)
        Dim UdpEnvio As ClsUdpSend = GetUdp(False)

        Dim result As Byte() = UdpEnvio.SendRecvTrama(con, cmd)

        Dim recibido As String = System.Text.Encoding.ASCII.GetString(result)

        ' Scenes and circuits count as accepted when the reply starts with "EVAL".
        If (recibido.StartsWith("EVAL")) Then

            Txt_Add("Escena Seleccionada, Central " & CentralNumber & " Indice " & Index)
        End If

    End Sub
    Public Sub SetCircuit(ByVal val As Byte, ByVal CentralNumber As Byte, ByVal Index As Byte)

        If Me.Centrales.Count <= CentralNumber Then Return
        Dim con As Central = Me.Centrales(CentralNumber)

        Dim cmd(5) As Byte

        cmd(0) = &H53
        cmd(1) = &H56
        cmd(2) = &H41
        cmd(3) = &H4C
        cmd(4) = Index + 1
        ' Both index and value go out one higher than passed, as in the other set commands.
        cmd(5) = val + 1

        cmd = con.CompletarTrama(cmd)
        Dim UdpEnvio As ClsUdpSend = GetUdp(False)

        Dim result As Byte() = UdpEnvio.SendRecvTrama(con, cmd)

        Dim recibido As String = System.Text.Encoding.ASCII.GetString(result)

        If (recibido.StartsWith("EVAL")) Then

            Txt_Add("Circuito  Modificado, Central " & CentralNumber & " Indice " & Index)
        End If

    End Sub
    Public Sub SetConsigna(ByVal valor As Short, ByVal CentralNumber As Byte, ByVal Index As Byte)

        If Me.Centrales.Count <= CentralNumber Then Return
        Dim con As Central = Me.Centrales(CentralNumber)

        Dim cmd(6) As Byte

        cmd(0) = &H57
        cmd(1) = &H43
        cmd(2) = &H4F
        cmd(3) = &H57
        cmd(4) = Index + 1
        ' Same encoding the history decoder reverses: each byte one higher unless it is 255. 300
        ' (0x012C) becomes 2 and 45, and -1 becomes 255 and 255.
        Dim aux As Integer = valor And &HFF00
        aux = aux >> 8
        cmd(5) = CByte(aux)
        If cmd(5) < 255 Then cmd(5) += 1
        cmd(6) = valor And &HFF
        If cmd(6) < 255 Then cmd(6) += 1

        cmd = con.CompletarTrama(cmd)
        Dim UdpEnvio As ClsUdpSend = GetUdp(False)

        Dim result As Byte() = UdpEnvio.SendRecvTrama(con, cmd)

        Dim recibido As String = System.Text.Encoding.ASCII.GetString(result)

        ' A setpoint counts as accepted when the reply starts with "SEPOI".
        If (recibido.StartsWith("SEPOI")) Then

            Txt_Add("Setpoint Modificado, Central " & CentralNumber & " Indice " & Index)
        End If

    End Sub
End Class
