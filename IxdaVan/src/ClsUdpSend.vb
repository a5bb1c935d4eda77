' Sends a byte frame over UDP to the IP and port of a Central and, unless opened write-only, waits
' for one reply. Ini binds a local UdpClient first, trying successive ports. SendRecvTrama retries
' the exchange on the calling thread. SendTrama stores the target and frame in fields and runs the
' same retry loop on a new thread, raising UserPacketCompleted when the reply text starts with
' "USEPO". Every reply lands in the shared receiveBytes field.
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports System.Text

Public Class ClsUdpSend
    Public Event UserPacketCompleted(ByRef Udp As ClsUdpSend)
    Public Port As Integer = 21000
    ''' <summary>
    ''' When True, Comunicacion counts a frame as delivered once it is sent and never waits for a
    ''' reply.
    ''' </summary>
    Dim SoloEnvio As Boolean = False
    Dim UdpClient As UdpClient
    Const Reintento As Byte = 6
    ''' <summary>
    ''' Each reply replaces this array, so it starts as a three-byte placeholder until the first
    ''' exchange succeeds.
    ''' </summary>
    Dim receiveBytes() As Byte = {1, 2, 3}
    Public ce As Central
    Dim SendData() As Byte

    Public Function Iniciar(OnlyWrite As Boolean, puerto As Integer) As Integer
        SoloEnvio = OnlyWrite
        Port = puerto
        Return Ini(Port)
    End Function

    Public Function Ini(puerto As Integer) As Integer
        Dim cIni As Boolean = False
        Port = puerto
        ' Retries until a bind succeeds and returns the port actually bound, which may be higher
        ' than puerto.
        While cIni = False
            cIni = conectar()
        End While
        Return Port
    End Function

    Private Function conectar() As Boolean
        Try
            UdpClient = New UdpClient(Port)
            UdpClient.Client.SendTimeout = 1000
            UdpClient.Client.ReceiveTimeout = 1500
            Return True
        Catch ex As Exception
            ' A busy port moves the search on by one and wraps after 21100, e.g. 21100 fails, then
            ' 21101 becomes 21000.
            Port += 1
            If Port > 21100 Then Port = 21000
            Return False
        End Try
    End Function

    Public Function SendRecvTrama(ByRef cen As Central, ByRef data() As Byte) As Byte()
        ' Failure is reported as three bytes that each equal Reintento, 6.
        Dim ReturnError() As Byte = {Reintento, Reintento, Reintento}
        Try
            For c = 0 To (Reintento - 1)
                If Comunicacion(cen, data) = True Then
                    Return receiveBytes
                End If
            Next
            ' The socket is closed here as in a successful exchange, so another exchange needs Ini
            ' to bind a new client.
            UdpClient.Close()
            Return ReturnError
        Catch ex As Exception
            UdpClient.Close()
            Return ReturnError
        End Try
    End Function

    Private Sub SendingTrama()
        Try
            For c = 0 To (Reintento - 1)
                If Comunicacion(ce, SendData) = True Then
                    Dim UserPackValidation As String = Encoding.UTF8.GetString(receiveBytes)
                    If UserPackValidation.StartsWith("USEPO") Then RaiseEvent UserPacketCompleted(Me) 'Comando 
                    Exit Sub
                End If
            Next
            UdpClient.Close()
        Catch ex As Exception
            UdpClient.Close()
        End Try
    End Sub

    Public Sub SendTrama(ByRef cen As Central, ByRef data() As Byte)
        ce = cen
        ' The worker thread reads the target and frame from these fields, because the thread
        ' delegate takes no arguments.
        SendData = data
        Dim Hilo As New Thread(AddressOf SendingTrama)
        Hilo.Start()
    End Sub

    Private Function Comunicacion(ByRef cen As Central, ByRef data() As Byte) As Boolean
        Try
            UdpClient.Connect(cen.Ip, cen.Port)
            Dim bytesSent As Integer = UdpClient.Send(data, data.Length)
            If (bytesSent > 0) Then
                If SoloEnvio = True Then
                    UdpClient.Close()
                    Return True
                End If
                ' Receive overwrites this endpoint with the sender's; a silence longer than
                ' ReceiveTimeout throws, which returns False so the caller tries again.
                Dim RemoteIpEndPoint As New IPEndPoint(IPAddress.Parse(cen.Ip), Port)
                receiveBytes = UdpClient.Receive(RemoteIpEndPoint)
                If receiveBytes.Length > 0 Then
                    UdpClient.Close()
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
