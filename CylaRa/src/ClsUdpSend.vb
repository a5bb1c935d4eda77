' Sends a byte frame over UDP to a central and waits for one reply datagram. Iniciar binds a local
' UDP client at Port, moving up one port after each failed bind and wrapping from 21199 back to
' 21100, and returns the port it bound. SendTrama then makes up to four send/receive attempts
' through Comunicacion, which passes the reply back in receiveBytes. SendTrama closes the client
' whether it succeeds or fails, so Iniciar must run again before the next send.
Imports System.Net
Imports System.Net.Sockets

Public Class ClsUdpSend
    Public Port As Integer = 21100
    Private UdpClient As UdpClient
    Private Const Reintento As Byte = 4

    Public Function Iniciar() As Integer
        Return Ini(Port)

    End Function

    Public Function Iniciar(puerto As Integer) As Integer
        Port = puerto
        Return Ini(Port)

    End Function

    Public Function Ini(puerto As Integer) As Integer
        Dim conectado As Boolean = False
        ' This loop ends only once a bind succeeds.
        Do While conectado = False
            conectado = conectar()
        Loop
        Return Port
    End Function

    Private Function conectar() As Boolean
        Try
            UdpClient = New UdpClient(Port)
            UdpClient.Client.SendTimeout = 2000
            UdpClient.Client.ReceiveTimeout = 2500
            Return True
        Catch ex As Exception
            Port += 1
            If Port > 21198 Then
                Port = 21100
            End If
            Return False
        End Try
    End Function
    Private receiveBytes() As Byte

    Public Function SendTrama(ByRef cen As ClsCentral, ByRef data() As Byte) As Byte()
        ' The caller gets these three bytes of 6 when every attempt fails or an exception escapes.
        Dim Fail As Byte() = {6, 6, 6}
        Try
            ' Each unanswered attempt blocks in Receive for up to the 2500 ms timeout, so four
            ' failures take about ten seconds.
            For i = 0 To Reintento - 1
                If Comunicacion(cen, data) Then
                    Return receiveBytes
                End If
            Next
            UdpClient.Close()
            Return Fail
        Catch ex As Exception
            UdpClient.Close()
            Return Fail
        End Try
    End Function

    Private Function Comunicacion(ByRef cen As ClsCentral, ByRef data() As Byte) As Boolean
        Try
            UdpClient.Connect(cen.Ip, cen.Port)
            Dim bytesSent As Integer = UdpClient.Send(data, data.Length)
            Dim RemoteIpEndPoint As New IPEndPoint(cen.IpB, Port)
            If bytesSent > 0 Then
                ' Receive overwrites RemoteIpEndPoint with the sender's actual address, and a
                ' timeout throws, which the Catch turns into a failed attempt.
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
