''' <summary>A TCP port on loopback that nothing listens on, for a broker started by a test.</summary>
Public Module Network
    Public Function FreeTcpPort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return port
    End Function
End Module
