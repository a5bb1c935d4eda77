' Stand-in for the devices on an RS-485 line (SDM120 and CIRCUTOR MINI energy meters, an AirZone
' controller): a Modbus RTU slave behind a pseudo-terminal. socat links a pty at the port name it is
' given (/dev/ttyUSB<n>, a name that Mono's SerialPort.GetPortNames lists) to this program; Mono's
' SerialPort opens that pty when libptyserial.so (ptyserial.c) is preloaded.
'
' Usage: Serial.exe /dev/ttyUSB0 slave [slave ...]
' Each slave keeps 65536 holding registers (functions 3, 6 and 16) and 65536 input registers
' (function 4). A frame with a wrong CRC or for another slave gets no answer, another function
' gets exception 1. Prints READY, then "RX slave function address count|value [values]" a frame.
' Standard input (each answered by "OK <word>"; several values go to consecutive registers):
'   FLOAT slave register value..   floats in two input registers each, high word first (SDM120)
'   LONG slave register value..    32-bit integers in two holding registers each, high word first (CIRCUTOR)
'   REG slave register value..     holding registers (AirZone)
'   QUIT
Module Serial
    ReadOnly Holding As New Dictionary(Of Byte, UShort())
    ReadOnly Input As New Dictionary(Of Byte, UShort())
    ReadOnly Gate As New Object
    Dim Line As Diagnostics.Process

    Sub Main(args As String())
        For Each slave In args.Skip(1)
            Holding(CByte(slave)) = New UShort(65535) {}
            Input(CByte(slave)) = New UShort(65535) {}
        Next
        Line = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("socat", "pty,raw,echo=0,ignoreeof,link=" & args(0) & " STDIO") With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False})
        While Not File.Exists(args(0))
            Threading.Thread.Sleep(50)
        End While
        Dim listener As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        listener.Start()
        Console.WriteLine("READY " & args(0))
        Dim text As String = Console.ReadLine()
        While text IsNot Nothing AndAlso text.Trim() <> "QUIT"
            Dim w As String() = text.Trim().Split(" "c)
            Try
                SyncLock Gate
                    For i = 3 To w.Length - 1
                        Select Case w(0)
                            Case "FLOAT" : Store(Input(CByte(w(1))), CInt(w(2)) + 2 * (i - 3), BitConverter.ToInt32(BitConverter.GetBytes(Single.Parse(w(i), Globalization.CultureInfo.InvariantCulture)), 0))
                            Case "LONG" : Store(Holding(CByte(w(1))), CInt(w(2)) + 2 * (i - 3), CInt(w(i)))
                            Case "REG" : Holding(CByte(w(1)))(CInt(w(2)) + i - 3) = CUShort(w(i))
                        End Select
                    Next
                End SyncLock
                Console.WriteLine("OK " & w(0))
            Catch ex As Exception
                Console.WriteLine("ERROR " & ex.Message)
            End Try
            text = Console.ReadLine()
        End While
        Line.Kill()
    End Sub

    Sub Store(table As UShort(), register As Integer, value As Integer)
        table(register) = CUShort((value >> 16) And &HFFFF)
        table(register + 1) = CUShort(value And &HFFFF)
    End Sub

    ' Collects the bytes that the master sends into frames by their function's length.
    Sub Listen()
        Dim pending As New List(Of Byte)
        Dim chunk(255) As Byte
        Dim count As Integer = Line.StandardOutput.BaseStream.Read(chunk, 0, chunk.Length)
        While count > 0
            pending.AddRange(chunk.Take(count))
            Dim size As Integer = If(pending.Count > 6 AndAlso pending(1) = 16, 9 + pending(6), 8)
            If pending.Count >= size Then
                Dim frame As Byte() = pending.Take(size).ToArray()
                pending.Clear()
                If Crc(frame, size - 2) = frame(size - 2) + frame(size - 1) * 256 Then Answer(frame)
            End If
            count = Line.StandardOutput.BaseStream.Read(chunk, 0, chunk.Length)
        End While
    End Sub

    Sub Answer(frame As Byte())
        Dim address As Integer = frame(2) * 256 + frame(3)
        Dim count As Integer = frame(4) * 256 + frame(5)
        Dim values As New List(Of Integer)
        Dim reply As New List(Of Byte) From {frame(0), frame(1)}
        If Not Holding.ContainsKey(frame(0)) Then Return
        SyncLock Gate
            Select Case frame(1)
                Case 3, 4
                    Dim table As UShort() = If(frame(1) = 3, Holding, Input)(frame(0))
                    reply.Add(CByte(count * 2))
                    For i = 0 To count - 1
                        reply.Add(CByte(table(address + i) >> 8))
                        reply.Add(CByte(table(address + i) And &HFF))
                    Next
                Case 6
                    Holding(frame(0))(address) = CUShort(count)
                    reply.AddRange(frame.Skip(2).Take(4))
                Case 16
                    For i = 0 To count - 1
                        values.Add(frame(7 + 2 * i) * 256 + frame(8 + 2 * i))
                        Holding(frame(0))(address + i) = CUShort(values(i))
                    Next
                    reply.AddRange(frame.Skip(2).Take(4))
                Case Else
                    reply = New List(Of Byte) From {frame(0), CByte(frame(1) Or &H80), 1}
            End Select
        End SyncLock
        Console.WriteLine("RX " & String.Join(" ", {frame(0), frame(1), address, count}.Concat(values)))
        Dim value As Integer = Crc(reply.ToArray(), reply.Count)
        reply.Add(CByte(value And &HFF))
        reply.Add(CByte(value >> 8))
        Line.StandardInput.BaseStream.Write(reply.ToArray(), 0, reply.Count)
        Line.StandardInput.BaseStream.Flush()
    End Sub

    ' Modbus CRC-16: from FFFF, reflected polynomial A001; sent low byte first.
    Function Crc(data As Byte(), length As Integer) As Integer
        Dim value As Integer = &HFFFF
        For i = 0 To length - 1
            value = value Xor data(i)
            For bit = 0 To 7
                value = If((value And 1) = 1, (value >> 1) Xor &HA001, value >> 1)
            Next
        Next
        Return value
    End Function
End Module
