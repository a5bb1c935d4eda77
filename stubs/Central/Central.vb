' Stand-in for a GaldaRo central (a device). It listens on UDP at the address and port it is
' given (127.0.0.x), keeps circuits, setpoints, alarms, conditioned items, sensors, scenes,
' schedules, special days, enable flags and trigger events, and answers every frame that CylaRa
' and IxdaVan send from that state. Each frame received is printed as "RX <name> <bytes>".
'
' Usage: mono Central.exe <ip> <port> [key]
' Commands on standard input:
'   ALARMA n | TESCOM | PACKET id b0 .. b9     send to the server at 127.0.0.1:21099
'   CIRCUIT i v | SENSOR i v | SETPOINT i v | ALARM i v | COND i 0|1   set a value
'   QUIT
Module Program
    Const Circuits As Integer = 30
    Dim Key As String = ""
    Dim Socket As UdpClient
    Dim ReadOnly Gate As New Object

    Dim Circuito(Circuits - 1) As Integer
    Dim Sensor(19) As Integer
    Dim Consigna(9) As Integer
    Dim Alarma As Integer() = Enumerable.Repeat(2, 10).ToArray()
    Dim Condicionado(9) As Boolean
    Dim Escena(9)() As Byte
    Dim Horario As New Dictionary(Of Integer, Byte())   ' key: day * 10 + block, 80 bytes each
    Dim HorEnabled As Boolean() = Enumerable.Repeat(True, 60).ToArray()
    Dim SpecialDays As New Dictionary(Of Integer, Byte())  ' special day 1 or 2: (month, day) pairs
    Dim Triggers As Byte() = Enumerable.Repeat(CByte(&H42), 48).ToArray()
    Dim ClockOffset As TimeSpan = TimeSpan.Zero
    ' the frames answered, none the start of another: a frame's name is the one it starts with, whatever bytes follow
    ReadOnly Frames As String() = {"EESE", "VACT", "ALRM", "CONENABLE", "SETPOINT", "SVAL", "WCOW", "WCON", "SSCE", "WESC",
        "RESC", "DOCOMAN", "COMANDO", "DESON", "DESOF", "METEO", "WHOR", "ENABLEHOR", "SETNOTI", "SETFH", "ESTADOINST",
        "READDAY", "WRIDAYE", "CLEARESPCDAY", "CLEARHORARIO", "HORWRI", "READHOR", "HOREAD", "WTGR", "RETRIGGER", "USEPA"}

    Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: Central.exe <ip> <port> [key]")
            Environment.Exit(2)
        End If
        If args.Length > 2 Then Key = args(2)
        For i As Integer = 0 To 9
            Escena(i) = New Byte(Circuits - 1) {}
        Next
        Socket = New UdpClient(New IPEndPoint(IPAddress.Parse(args(0)), CInt(args(1))))
        Dim listener As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        listener.Start()
        Console.WriteLine("READY " & args(0) & ":" & args(1))
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing AndAlso line.Trim() <> "QUIT"
            Try
                Command(line.Trim().Split(" "c))
            Catch ex As Exception
                Console.WriteLine("ERROR " & ex.Message)
            End Try
            line = Console.ReadLine()
        End While
    End Sub

    Sub Command(w As String())
        Dim server As New IPEndPoint(IPAddress.Loopback, 21099)
        SyncLock Gate
            Select Case w(0)
                Case "ALARMA"
                    Send(Text("ALARMA").Concat({CByte(w(1))}).ToArray(), server)
                Case "TESCOM"
                    Send(Text("TESCOM"), server)
                Case "PACKET"
                    Dim data As Byte() = w.Skip(2).Take(10).Select(Function(s) CByte(s)).ToArray()
                    Send(data.Concat({CByte(1), CByte(w(1)), CByte(255)}).Concat(Text("PK")).ToArray(), server)
                Case "CIRCUIT" : Circuito(CInt(w(1))) = CInt(w(2))
                Case "SENSOR" : Sensor(CInt(w(1))) = CInt(w(2))
                Case "SETPOINT" : Consigna(CInt(w(1))) = CInt(w(2))
                Case "ALARM" : Alarma(CInt(w(1))) = CInt(w(2))
                Case "COND" : Condicionado(CInt(w(1))) = w(2) = "1"
            End Select
        End SyncLock
        Console.WriteLine("OK " & w(0))
    End Sub

    Sub Listen()
        While True
            Dim remote As New IPEndPoint(IPAddress.Any, 0)
            Dim frame As Byte()
            Try
                frame = Socket.Receive(remote)
            Catch ex As SocketException
                Continue While
            End Try
            If Key.Length = 8 Then
                ' a secure central takes only frames that end with its key
                If frame.Length < 8 OrElse Encoding.ASCII.GetString(frame, frame.Length - 8, 8) <> Key Then
                    Console.WriteLine("REJECTED " & Encoding.ASCII.GetString(frame))
                    Continue While
                End If
                ReDim Preserve frame(frame.Length - 9)
            End If
            Dim reply As Byte()
            SyncLock Gate
                reply = Answer(frame)
            End SyncLock
            If reply IsNot Nothing Then Send(reply, remote)
        End While
    End Sub

    Sub Send(data As Byte(), target As IPEndPoint)
        Socket.Send(data, data.Length, target)
    End Sub

    Function Text(s As String) As Byte()
        Return Encoding.ASCII.GetBytes(s)
    End Function

    ''' <summary>A value travels as its byte + 1; 255 stays 255.</summary>
    Function Plus(v As Integer) As Byte
        v = v And 255
        Return CByte(If(v < 255, v + 1, 255))
    End Function

    Function Minus(b As Byte) As Integer
        Return If(b < 255, b - 1, 255)
    End Function

    Function Words(values As Integer()) As Byte()
        Return values.SelectMany(Function(v) {Plus(v And 255), Plus((v >> 8) And 255)}).ToArray()
    End Function

    Function Answer(f As Byte()) As Byte()
        Dim ascii As String = Encoding.ASCII.GetString(f)
        Dim name As String = If(Frames.FirstOrDefault(Function(n) ascii.StartsWith(n, StringComparison.Ordinal)), New String(ascii.TakeWhile(AddressOf Char.IsLetter).ToArray()))
        Dim args As Byte() = f.Skip(name.Length).ToArray()
        Console.WriteLine("RX " & name & " " & String.Join(",", args))
        Dim completed As Byte() = Text("COMPLETED")
        Select Case name
            Case "EESE"
                Return Text("VESC").Concat(Words(Sensor)).ToArray()
            Case "VACT"
                Return CircuitState("VVAL")
            Case "ALRM"
                Return Text("ESAL").Concat(Alarma.Select(Function(a) CByte(a))).ToArray()
            Case "CONENABLE"
                Return Text("ENCON").Concat(Condicionado.Select(Function(c) If(c, CByte(2), CByte(1)))).ToArray()
            Case "SETPOINT"
                Return SetpointState()
            Case "SVAL"
                Circuito(args(0) - 1) = Minus(args(1))
                Return CircuitState("EVAL")
            Case "WCOW"
                Consigna(args(0) - 1) = (Minus(args(1)) << 8) Or Minus(args(2))
                Return SetpointState()
            Case "WCON"
                For i As Integer = 0 To 9
                    Condicionado(i) = args(i) > 1
                Next
                Return completed
            Case "SSCE"
                Array.Copy(Escena(args(0) - 1).Select(Function(b) CInt(b)).ToArray(), Circuito, Circuits)
                Return CircuitState("EVAL")
            Case "WESC"
                ' a scene is written as the plain circuit states
                Escena(args(0) - 1) = args.Skip(1).Take(Circuits).ToArray()
                Return CircuitState("EVAL")
            Case "RESC"
                Return Text("VESC").Concat({args(0)}).Concat(Escena(args(0) - 1).Select(Function(b) Plus(b))).ToArray()
            Case "DOCOMAN", "COMANDO", "DESON", "DESOF", "METEO"
                Return completed
            Case "WHOR"
                For i As Integer = 0 To 59
                    HorEnabled(i) = args(i) <> 1
                Next
                Return completed
            Case "ENABLEHOR"
                Return Text("ENHOR").Concat(HorEnabled.Select(Function(e) If(e, CByte(2), CByte(1)))).ToArray()
            Case "SETNOTI"
                Alarma(args(0) - 1) = args(1)
                Return Text("WIALMO")
            Case "SETFH"
                Dim clock As New DateTime(2000 + args(6), args(5), args(4), args(2), args(1), args(0))
                ClockOffset = clock - Date.Now
                Return Text("SETFHOK")
            Case "ESTADOINST"
                Dim n As Date = Date.Now + ClockOffset
                Dim dow As Integer = If(n.DayOfWeek = DayOfWeek.Sunday, 7, CInt(n.DayOfWeek))
                Return Text("ESTACT").Concat({CByte(dow + 1), Plus(n.Hour), Plus(n.Minute), Plus(n.Day), Plus(n.Month), Plus(n.Year - 2000)}).ToArray()
            Case "READDAY"
                Dim pairs As Byte() = Nothing
                If Not SpecialDays.TryGetValue(args(0) - &H30, pairs) Then pairs = New Byte(49) {}
                Return Text("CFDA").Concat(pairs).ToArray()
            Case "WRIDAYE"
                SpecialDays(args(0)) = args.Skip(1).Take(50).ToArray()
                Return completed
            Case "CLEARESPCDAY"
                SpecialDays.Clear()
                Return Text("DIAS ESPECIALES BORRADOS")
            Case "CLEARHORARIO"
                Horario.Clear()
                Return Text("HORARIOS BORRADOS")
            Case "HORWRI"
                Horario(args(1) * 10 + args(0)) = args.Skip(2).Take(80).ToArray()
                Return Text("HWRT")
            Case "READHOR"
                Return ScheduleBlock(1, args(0))
            Case "HOREAD"
                Return ScheduleBlock(args(0), args(1))
            Case "WTGR"
                Triggers = args.Take(48).ToArray()
                Return completed
            Case "RETRIGGER"
                Return Text("TIGR").Concat(Triggers.Select(Function(b) Plus(b))).ToArray()
            Case "USEPA"
                Return Text("USEPO")
        End Select
        Return Nothing
    End Function

    Function CircuitState(prefix As String) As Byte()
        Return Text(prefix).Concat(Circuito.Select(Function(v) Plus(v))).ToArray()
    End Function

    Function SetpointState() As Byte()
        Return Text("SEPOI").Concat(Words(Consigna)).ToArray()
    End Function

    Function ScheduleBlock(block As Integer, day As Integer) As Byte()
        Dim data As Byte() = Nothing
        If Not Horario.TryGetValue(day * 10 + block, data) Then data = Enumerable.Repeat(CByte(&H42), 80).ToArray()
        Return Text("EHR").Concat({CByte(block)}).Concat(data.Select(Function(b) Plus(b))).ToArray()
    End Function
End Module
