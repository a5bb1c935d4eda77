' Runs a Modbus RTU master over a serial port whose settings come from a text file, with one
' background thread carrying all traffic on the port. Inicio reads the file, opens the port and
' starts BucleCom. That thread serves the oldest queued entry in Comandos, or, when nothing is
' queued, reads the next address in Registros so the cache keeps refreshing. WriteModbus and
' ReadModbus never touch the port: they queue a Comando under an id, then poll Respuestas until
' BucleCom posts an answer under that same id. Comandos is the lock for Comandos, Respuestas and
' Registros alike, and StopCom clears the run flag that ends both the thread and the waits.
Imports System.IO.Ports
Imports System.IO
Imports System.Threading
Imports System
Public Module InstAirZone
    Public WithEvents Puerto As New SerialPort
    ''' <summary>
    ''' Run flag, True from a successful open until StopCom or a failed start; the polling loop and
    ''' the public request methods stop or refuse while it is False.
    ''' </summary>
    Public ComunicaionOK As Boolean

    ''' <summary>
    ''' Number of controllers read from the first line of the configuration file; it sets how many
    ''' register blocks Registros gets.
    ''' </summary>
    Public SlaveNumber As Integer = 0
    Private BucleComunicacion As Thread
    ''' <summary>
    ''' Holds the frame last gathered by RecepcionDatos, header and CRC included; Read strips it in
    ''' place, so it only means something straight after a successful receive on the same thread.
    ''' </summary>
    Private TramaEntrada As List(Of Byte)
    Private Const Ruta = "C:\Users\Public\Documents\log\ConfigConAzone.cfg"

    ''' <summary>
    ''' Pending requests keyed by a caller-made id; this dictionary is also the lock object for
    ''' Respuestas and Registros.
    ''' </summary>
    Public Comandos As New Dictionary(Of String, Comando)
    ''' <summary>
    ''' Answers posted by BucleCom under the id of the request they answer, and removed by the
    ''' waiting caller.
    ''' </summary>
    Public Respuestas As New Dictionary(Of String, Byte())
    ''' <summary>
    ''' Maps each register address to the last value read by the background poll; acknowledged
    ''' writes also update it.
    ''' </summary>
    Public Registros As New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Address stride between controller blocks: the block for controller i starts at i times this
    ''' value.
    ''' </summary>
    Public Const Registro_Inicial = 256
    ''' <summary>
    ''' Set True each time the poll has passed once over every cached register; it stays True until
    ''' the next start or stop.
    ''' </summary>
    Public Ciclo_Completo As Boolean = False

    ''' <summary>
    ''' Request record: Escritura selects write or read, and for writes a Nothing Valores selects
    ''' the single-value frame over the multi-value one.
    ''' </summary>
    Class Comando
        Public Escritura As Boolean
        Public Device_Number As Byte
        Public Funcion As Byte
        Public Direccion As Integer
        Public Valores As Integer()
        Public Valor As Integer
        Public DataNumber As Integer

        ''' <summary>
        ''' Single-value write that leaves Valores Nothing, which makes BucleCom send the
        ''' one-register frame.
        ''' </summary>
        Public Sub Write(NEsclavo As Byte, Funtion As Byte,
                         addr As Integer, val As Integer)
            Escritura = True
            Device_Number = NEsclavo
            Funcion = Funtion
            Direccion = addr
            Valor = val
        End Sub

        ''' <summary>
        ''' Multi-value write; a non-Nothing Valores makes BucleCom send the frame with a byte count
        ''' and every value.
        ''' </summary>
        Public Sub Write(NEsclavo As Byte, Funtion As Byte,
                          addr As Integer, val As Integer())
            Escritura = True
            Device_Number = NEsclavo
            Funcion = Funtion
            Direccion = addr
            Valores = val
        End Sub

        Public Sub Read(NEsclavo As Byte, Funtion As Byte,
                        addr As Integer, NDatos As Integer)
            Escritura = False
            Device_Number = NEsclavo
            Funcion = Funtion
            Direccion = addr
            DataNumber = NDatos
        End Sub

    End Class

    ''' <summary>
    ''' Starts only when communication is not already running, so repeated calls neither reopen the
    ''' port nor start a second polling thread.
    ''' </summary>
    Public Sub Inicio()
        If ComunicaionOK = False Then IniComAirZone()
    End Sub

    ''' <summary>
    ''' Reads the configuration file line by line in a fixed order: controller count, port name,
    ''' baud rate, parity name, data bits, stop bits. Any failure on the way leaves ComunicaionOK
    ''' False.
    ''' </summary>
    Private Sub IniComAirZone()
        Dim LectorArchivo As StreamReader

        Try
            If File.Exists(Ruta) Then
                LectorArchivo = New StreamReader(Ruta)
                'Leer fichero
                SlaveNumber = CInt(LectorArchivo.ReadLine())
                If SlaveNumber > 0 Then
                    Ciclo_Completo = False
                    ' With SlaveNumber 2 the cache gets the keys 0, 256, 259, 264, 512, 515 and
                    ' 520, which is seven entries; Ciclo_Completo is cleared because the new set
                    ' has not been polled yet.
                    Registros.Clear()
                    Registros.Add(0, 0)
                    For i As Integer = 1 To SlaveNumber
                        Dim Reg As Integer = i * Registro_Inicial
                        Registros.Add(Reg, 0)
                        Registros.Add(Reg + 3, 0)
                        Registros.Add(Reg + 8, 0)
                    Next

                    Dim NombrePuerto As String = LectorArchivo.ReadLine()
                    ' If the port name is not present on this machine, the port stays closed and
                    ' no thread is started.
                    If SerialPort.GetPortNames.Contains(NombrePuerto) Then
                        Puerto.PortName = NombrePuerto

                        Puerto.BaudRate = CInt(LectorArchivo.ReadLine())

                        ' Text that matches none of these names leaves the port's previous parity
                        ' in place; the stop-bit line below works the same way.
                        Select Case LectorArchivo.ReadLine()
                            Case "Even"
                                Puerto.Parity = Parity.Even
                            Case "Mark"
                                Puerto.Parity = Parity.Mark
                            Case "None"
                                Puerto.Parity = Parity.None
                            Case "Odd"
                                Puerto.Parity = Parity.Odd
                            Case "Space"
                                Puerto.Parity = Parity.Space
                        End Select

                        Puerto.DataBits = CInt(LectorArchivo.ReadLine())

                        Select Case LectorArchivo.ReadLine()
                            Case "Ninguno"
                                Puerto.StopBits = StopBits.None
                            Case "1"
                                Puerto.StopBits = StopBits.One
                            Case "2"
                                Puerto.StopBits = StopBits.Two
                        End Select

                        Puerto.ReadTimeout = 1000
                        Puerto.Open()
                        ' The flag has to be True before the thread starts, because the loop in
                        ' BucleCom exits at once when it is False.
                        ComunicaionOK = True
                        BucleComunicacion = New Thread(AddressOf BucleCom)
                        BucleComunicacion.Start()

                    Else
                        ComunicaionOK = False
                    End If
                Else
                    ComunicaionOK = False
                End If

                LectorArchivo.Close()
            Else

                ' With no configuration file no port is opened and no polling thread is started,
                ' so communication stays off and a later Inicio tries again.
                ComunicaionOK = False
            End If

        Catch ex As Exception

            ' CInt on non-numeric lines and Open on a busy port throw here; the port and reader
            ' are closed so a later Inicio can try again.
            ComunicaionOK = False
            Puerto.Close()

            If IsNothing(LectorArchivo) = False Then LectorArchivo.Close()
            ComunicaionOK = False

        End Try
    End Sub

    ''' <summary>
    ''' Clears the run flag first so BucleCom and any waiting WriteModbus or ReadModbus stop. It
    ''' then waits 4 s for the thread's current exchange, closes the port and discards queued
    ''' requests and answers.
    ''' </summary>
    Public Sub StopCom()
        Dim Intentos As Integer = 0
        While ComunicaionOK

            Try
                ComunicaionOK = False
                Ciclo_Completo = False
                Thread.Sleep(4000)
                If IsNothing(Puerto) = False Then
                    If Puerto.IsOpen Then Puerto.Close()
                End If
                SyncLock Comandos
                    Comandos.Clear()
                    Respuestas.Clear()
                End SyncLock
            Catch z As Exception
                Intentos = Intentos + 1
                If Intentos > 4 Then
                    Exit While
                End If
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Body of the single thread that carries port traffic. Each pass holds the Comandos lock for
    ''' one whole exchange, retries included, so a caller queuing a request waits for that exchange
    ''' to finish.
    ''' </summary>
    Private Sub BucleCom()
        Dim contador As Integer = 0
        While ComunicaionOK
            ' Callers touch Comandos, Respuestas and Registros only while this thread sleeps.
            SyncLock Comandos
                ' Queued requests come first; the poll only moves on while the queue is empty.
                If Comandos.Count < 1 Then
                    ' Wrapping past the last key marks one full pass; with seven cached registers,
                    ' the pass ends after the seventh read.
                    If contador >= Registros.Count Then
                        contador = 0
                        Ciclo_Completo = True
                    End If

                    Dim Dir As Integer = Registros.Keys(contador)

                    ' Always reads one holding register (function 3) from device 1 at the cached
                    ' address, whatever the value of SlaveNumber.
                    Dim data As Byte() = Read(1, 3, Dir, 1)


                    ' A good one-register reply leaves exactly two data bytes, while a failed read
                    ' returns 101 bytes, so the cache keeps its old value.
                    If data.Length = 2 Then Registros(Dir) = ConvertDatasToInt(data(0), data(1))

                    contador += 1
                Else

                    ' Serves the first key the dictionary enumerates; the request is removed
                    ' before its answer is posted, so at any moment the id sits in only one of the
                    ' two dictionaries.
                    Dim clave As String = Comandos.Keys(0)
                    Dim Comando As Comando = Comandos(clave)
                    If Comando.Escritura Then
                        Dim Escrito As Boolean
                        If IsNothing(Comando.Valores) Then Escrito = Write(Comando.Device_Number, Comando.Funcion, Comando.Direccion, Comando.Valor) Else Escrito = Write(Comando.Device_Number, Comando.Funcion, Comando.Direccion, Comando.Valores)
                        Comandos.Remove(clave)
                        Dim answer(0) As Byte
                        ' The entry is posted only when the controller acknowledged the write; without it
                        ' the waiting caller times out and returns False.
                        If Escrito Then Respuestas.Add(clave, answer)
                    Else
                        ' A failed read still posts an answer, the 101-byte zero array from Read,
                        ' so the waiting ReadModbus returns that rather than NumeroDatos bytes.
                        Dim answer As Byte() = Read(Comando.Device_Number, Comando.Funcion, Comando.Direccion, Comando.DataNumber)
                        Comandos.Remove(clave)
                        Respuestas.Add(clave, answer)
                    End If

                End If
            End SyncLock
            ' Sleeping outside the lock gives callers a window to queue requests and collect
            ' answers.
            Thread.Sleep(150)
        End While
    End Sub

    ''' <summary>
    ''' Gathers one reply frame into TramaEntrada. It checks every 100 ms, gives up after 25 checks
    ''' (about 2.7 s) and drops unread input, and it returns True as soon as the bytes gathered so
    ''' far end with a matching CRC.
    ''' </summary>
    Private Function RecepcionDatos() As Boolean
        Dim Continuar As Boolean
        Dim contador As Integer

        Try
            TramaEntrada = New List(Of Byte)

            While Continuar = False
                Thread.Sleep(100)

                contador += 1
                If contador > 25 Then
                    Thread.Sleep(100)
                    Puerto.DiscardInBuffer()
                    Return False
                End If

                If Puerto.BytesToRead > 0 Then
                    While Puerto.BytesToRead > 0
                        TramaEntrada.Add(CByte(Puerto.ReadByte))
                    End While
                    ' Seven bytes is the shortest reply these requests get: a one-register read
                    ' made of address, function, byte count, two data bytes and two CRC bytes.
                    If TramaEntrada.Count > 6 Then

                        ' Compares the CRC of every byte except the last two with those last two
                        ' read high byte first, since the frame carries the low byte first; both
                        ' sides are four hex digits.
                        Dim temp1 As String = Hex(CRC(TramaEntrada.ToArray, TramaEntrada.Count - 2)).Trim.PadLeft(4, "0")
                        Dim temp2 As String = Hex(TramaEntrada.Item(TramaEntrada.Count - 1)).PadLeft(2, "0") & Hex(TramaEntrada.Item(TramaEntrada.Count - 2)).PadLeft(2, "0")

                        If temp1 = temp2 Then
                            Continuar = True
                            Return True
                        End If

                    End If
                End If
            End While

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds a multi-register write frame: address, function, start address, register count, byte
    ''' count, each value high byte first, then the CRC. It sends at most three times, each time
    ''' waiting up to about 2.7 s for a reply.
    ''' </summary>
    Private Function Write(NEsclavo As Byte, Funcion As Byte, _
                           DireccionIni As Integer, Valores As Integer()) As Boolean
        Dim Modbus_Data As New List(Of Byte)
        Dim ModbusLength As Byte() = New Byte(1) {}
        Dim sf As String
        Dim Reintentos As Integer
        Dim OKRecepcion As Boolean

        Try
            If ComunicaionOK = False Then Return False

            '1.- Construimos trama a enviar
            ' ---------------------------
            Modbus_Data.Add(NEsclavo)
            Modbus_Data.Add(Funcion)
            ' ExtraerByte puts the high byte at index 1, so adding index 1 first gives the
            ' high-byte-first order used by Modbus.
            ModbusLength = ExtraerByte(DireccionIni)
            Modbus_Data.Add(ModbusLength(1))
            Modbus_Data.Add(ModbusLength(0))

            ModbusLength = ExtraerByte(Valores.Count)
            Modbus_Data.Add(ModbusLength(1))
            Modbus_Data.Add(ModbusLength(0))

            ' The byte count is narrowed to a byte; more than 127 values overflow, throw, and the
            ' method returns False.
            Modbus_Data.Add(Valores.Count * 2)
            For i As Integer = 0 To Valores.Count - 1
                ModbusLength = ExtraerByte(Valores(i))
                Modbus_Data.Add(ModbusLength(1))
                Modbus_Data.Add(ModbusLength(0))
            Next
            ' For CRC &H1234, sf is "1234" and the frame ends with &H34 then &H12, low byte first
            ' as Modbus RTU requires.
            sf = Hex(CRC(Modbus_Data.ToArray, Modbus_Data.Count)).Trim.PadLeft(4, "0")

            Modbus_Data.Add(CByte("&H" & sf(2) & sf(3)))
            Modbus_Data.Add(CByte("&H" & sf(0) & sf(1)))

            While OKRecepcion = False And Reintentos < 3

                Puerto.Write(Modbus_Data.ToArray, 0, Modbus_Data.Count)
                OKRecepcion = RecepcionDatos()
                Reintentos += 1
            End While
            Return OKRecepcion
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The same exchange for a single value: six header bytes plus two CRC bytes make a fixed
    ''' eight-byte frame.
    ''' </summary>
    Private Function Write(NEsclavo As Byte, Funcion As Byte, _
                           DireccionIni As Integer, Valor As Integer) As Boolean
        Dim Modbus_Data As New List(Of Byte)
        Dim ModbusLength As Byte() = New Byte(1) {}
        Dim sf As String
        Dim Reintentos As Integer
        Dim OKRecepcion As Boolean

        Try
            If ComunicaionOK = False Then Return False

            '1.- Construimos trama a enviar
            ' ---------------------------
            Modbus_Data.Add(NEsclavo)
            Modbus_Data.Add(Funcion)
            ModbusLength = ExtraerByte(DireccionIni)
            Modbus_Data.Add(ModbusLength(1))
            Modbus_Data.Add(ModbusLength(0))
            ModbusLength = ExtraerByte(Valor)
            Modbus_Data.Add(ModbusLength(1))
            Modbus_Data.Add(ModbusLength(0))
            sf = Hex(CRC(Modbus_Data.ToArray, 6)).Trim.PadLeft(4, "0")

            Modbus_Data.Add(CByte("&H" & sf(2) & sf(3)))
            Modbus_Data.Add(CByte("&H" & sf(0) & sf(1)))

            While OKRecepcion = False And Reintentos < 3

                Puerto.Write(Modbus_Data.ToArray, 0, 8)
                OKRecepcion = RecepcionDatos()
                Reintentos += 1
            End While
            Return OKRecepcion
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends an eight-byte read request and, on success, returns only the data bytes of the reply;
    ''' any failure returns a 101-byte zero array, which callers tell apart by its length.
    ''' </summary>
    Private Function Read(NEsclavo As Byte, Funcion As Byte,
                          DireccionIni As Integer,
                          NumeroDatos As Integer) As Byte()
        Dim Modbus_Data() As Byte
        Dim ModbusLength() As Byte
        Dim Valores As Integer()
        Dim sf As String

        Dim Reintentos As Integer
        Dim OKRecepcion As Boolean

        Try
            If ComunicaionOK = False Then Return New Byte(100) {}

            ReDim ModbusLength(1)

            '1.- Construimos trama a enviar
            ReDim Modbus_Data(7)
            ReDim Valores(NumeroDatos - 1)

            Modbus_Data(0) = NEsclavo
            Modbus_Data(1) = Funcion

            ModbusLength = ExtraerByte(DireccionIni)
            Modbus_Data(2) = ModbusLength(1)
            Modbus_Data(3) = ModbusLength(0)

            ModbusLength = ExtraerByte(NumeroDatos)
            Modbus_Data(4) = ModbusLength(1)
            Modbus_Data(5) = ModbusLength(0)

            sf = Hex(CRC(Modbus_Data, 6)).Trim.PadLeft(4, "0")

            Modbus_Data(6) = CByte("&H" & sf(2) & sf(3))
            Modbus_Data(7) = CByte("&H" & sf(0) & sf(1))

            While OKRecepcion = False And Reintentos < 3
                Puerto.Write(Modbus_Data, 0, 8)
                OKRecepcion = RecepcionDatos()
                Reintentos += 1
            End While

            If OKRecepcion Then

                ' Drops address, function and byte count at the front and the two CRC bytes at the
                ' end; a reply of 01 03 02 00 0A plus CRC leaves {&H00, &H0A}.
                TramaEntrada.RemoveRange(0, 3)
                TramaEntrada.RemoveRange(TramaEntrada.Count - 2, 2)

                Return TramaEntrada.ToArray
            End If


            Return New Byte(100) {}
        Catch ex As Exception
            Return New Byte(100) {}
        End Try
    End Function

    ''' <summary>
    ''' Joins four bytes with b1 as the most significant; the array is reversed because BitConverter
    ''' expects the least significant byte first on little-endian machines.
    ''' </summary>
    Private Function ConvertDatasToInt(b1 As Byte, b2 As Byte, b3 As Byte, b4 As Byte) As Integer

        Return BitConverter.ToInt32(New Byte() {b4, b3, _
                                  b2, b1}, 0)
    End Function

    ''' <summary>
    ''' Joins two bytes with b1 as the high byte: b1 &amp;H01 and b2 &amp;H0A give "&amp;H10A",
    ''' which is 266. b2 is padded to two hex digits so that a low byte below &amp;H10 keeps its
    ''' place.
    ''' </summary>
    Private Function ConvertDatasToInt(b1 As Byte, b2 As Byte) As Integer

        Return CType("&H" & Hex(b1) & Hex(b2).PadLeft(2, "0"), Integer)

    End Function

    Private Function ConvertDatasToSingle(byte1 As Byte, byte2 As Byte,
                                          byte3 As Byte, byte4 As Byte) As Single
        Return ConvertDatasToSingle(New Byte() {byte1, byte2, byte3, byte4})
    End Function

    ''' <summary>
    ''' Reads four bytes as a single-precision float with data(0) as the most significant byte. The
    ''' hex text parses back into the same bytes, which are then reversed for little-endian
    ''' BitConverter. Any error, such as fewer than four bytes, gives 0.
    ''' </summary>
    Private Function ConvertDatasToSingle(data As Byte()) As Single
        Dim V1 As Single
        Try
            Dim hexTexto As String
            hexTexto = Hex(data(0)).PadLeft(2, "0") &
                            Hex(data(1)).PadLeft(2, "0") &
                            Hex(data(2)).PadLeft(2, "0") &
                            Hex(data(3)).PadLeft(2, "0")

            Dim j As Integer = 0
            Dim i As Integer = 0
            Dim res_bytes(3) As Byte

            For j = 0 To hexTexto.Length - 1 Step 2
                res_bytes(i) = Byte.Parse((hexTexto(j) & hexTexto(j + 1)), Globalization.NumberStyles.HexNumber)
                i += 1
            Next

            Array.Reverse(res_bytes)
            V1 = BitConverter.ToSingle(res_bytes, 0)
        Catch ex As Exception
            V1 = 0.0
        End Try
        Return V1
    End Function

    ''' <summary>
    ''' Splits a value in the range 0 to &amp;HFFFF into a low byte at index 0 and a high byte at
    ''' index 1. For example, 264 gives Hex "108", padded to "0108", so index 1 holds &amp;H01 and
    ''' index 0 holds &amp;H08.
    ''' </summary>
    Private Function ExtraerByte(valor As Integer) As Byte()
        Dim temp As Byte() = New Byte(1) {}
        Dim S As String
        S = Hex(valor)
        S = S.Trim.PadLeft(4, "0")
        temp(1) = CByte("&H" & S(0) & S(1))
        temp(0) = CByte("&H" & S(2) & S(3))
        Return temp
    End Function

    ''' <summary>
    ''' Modbus CRC-16: starts at &amp;HFFFF and XORs in each of the first lbuf bytes. For each of
    ''' the 8 bits it then shifts right one place, XORing &amp;HA001 when the bit shifted out was 1.
    ''' </summary>
    Private Function CRC(buf As Byte(), lbuf As Integer) As Integer
        Dim crc_temp, i, j, flag As Integer
        crc_temp = &HFFFF

        For i = 0 To lbuf - 1
            crc_temp = crc_temp Xor buf(i)

            For j = 0 To 7
                flag = crc_temp And &H1
                ' Clearing bit 0 before halving and masking with &H7FFF turns the division into an
                ' exact logical right shift by one.
                crc_temp = CLng((crc_temp And &HFFFE) / 2) And &H7FFF

                If flag > 0 Then
                    crc_temp = crc_temp Xor &HA001
                End If
            Next j
        Next i
        Return crc_temp
    End Function

    ''' <summary>
    ''' Queues a write and blocks the caller until BucleCom answers, or until about 8 s of checks pass.
    ''' </summary>
    Public Function WriteModbus(NEsclavo As Byte, Funtion As Byte, addr As Integer, val As Integer()) As Boolean
        ' Returns at once when stopped, before anything is queued.
        If ComunicaionOK = False Then Return False

        ' The id is built from seconds and milliseconds; at 7 s 45 ms it is "745". A "|" is
        ' appended until no queued id and no answer left by a caller that gave up matches.
        Dim num As String = DateTime.Now.Second.ToString & DateTime.Now.Millisecond.ToString
        SyncLock Comandos
            While Comandos.ContainsKey(num) Or Respuestas.ContainsKey(num)
                num &= "|"
            End While

            Dim Comando = New Comando
            Comando.Write(NEsclavo, Funtion, addr, val)
            Comandos.Add(num, Comando)
        End SyncLock
        ' Waits once before the first check, since BucleCom needs at least one exchange to answer.
        Thread.Sleep(100)
        Dim Respuesta As Boolean = False
        Dim Continuar As Integer

        ' 80 checks of 100 ms each, roughly 8 s plus the wait for a command being served, then
        ' returns False.
        While Respuesta = False And Continuar < 80
            SyncLock Comandos
                Respuesta = Respuestas.ContainsKey(num)
            End SyncLock

            If Respuesta = False Then
                Thread.Sleep(100)
                Continuar += 1
            Else

                ' After an acknowledged write, the cached values for the written addresses are
                ' updated at once instead of waiting for the next poll. For addr 256 with three
                ' values, only 256 of 256, 257 and 258 is cached, so only it changes.
                SyncLock Comandos
                    For i As Integer = 0 To val.Count - 1
                        If Registros.ContainsKey(addr + i) Then
                            Registros(addr + i) = val(i)
                        End If
                    Next

                    Respuestas.Remove(num)
                End SyncLock

            End If
        End While

        Return Respuesta


    End Function

    ''' <summary>
    ''' Single-value form of the queued write, with the same id, the same wait and a cache update
    ''' for addr alone.
    ''' </summary>
    Public Function WriteModbus(NEsclavo As Byte, Funtion As Byte, addr As Integer, val As Integer) As Boolean
        If ComunicaionOK = False Then Return False

        Dim num As String = DateTime.Now.Second.ToString & DateTime.Now.Millisecond.ToString
        SyncLock Comandos
            While Comandos.ContainsKey(num) Or Respuestas.ContainsKey(num)
                num &= "|"
            End While

            Dim Comando = New Comando
            Comando.Write(NEsclavo, Funtion, addr, val)
            Comandos.Add(num, Comando)
        End SyncLock
        Thread.Sleep(100)
        Dim Respuesta As Boolean = False
        Dim Continuar As Integer

        While Respuesta = False And Continuar < 80
            SyncLock Comandos
                Respuesta = Respuestas.ContainsKey(num)
            End SyncLock

            If Respuesta = False Then
                Thread.Sleep(100)
                Continuar += 1
            Else
                SyncLock Comandos
                    If Registros.ContainsKey(addr) Then
                        Registros(addr) = val
                    End If
                    Respuestas.Remove(num)
                End SyncLock

            End If
        End While

        Return Respuesta
    End Function

    ''' <summary>
    ''' Queues a read and waits as WriteModbus does; it returns a copy of the posted answer, or
    ''' NumeroDatos zero bytes when stopped or after about 8 s with no answer.
    ''' </summary>
    Public Function ReadModbus(NEsclavo As Byte, Funtion As Byte, addr As Integer, NumeroDatos As Integer) As Byte()
        If ComunicaionOK = False Then Return New Byte(NumeroDatos - 1) {}

        Dim num As String = DateTime.Now.Second.ToString & DateTime.Now.Millisecond.ToString
        SyncLock Comandos
            While Comandos.ContainsKey(num) Or Respuestas.ContainsKey(num)
                num &= "|"
            End While

            Dim Comando = New Comando
            Comando.Read(NEsclavo, Funtion, addr, NumeroDatos)
            Comandos.Add(num, Comando)
        End SyncLock
        Thread.Sleep(100)
        Dim Respuesta As Boolean = False
        Dim Continuar As Integer

        While Respuesta = False And Continuar < 80
            SyncLock Comandos
                Respuesta = Respuestas.ContainsKey(num)
            End SyncLock

            If Respuesta = False Then
                Thread.Sleep(100)
                Continuar += 1
            End If

        End While

        If Respuesta Then
            SyncLock Comandos
                ' The answer is copied before its entry is removed, so the array returned does not
                ' depend on the dictionary.
                Dim returnData As Byte() = DirectCast(Respuestas(num).Clone, Byte())
                Respuestas.Remove(num)
                Return returnData
            End SyncLock
        End If

        Return New Byte(NumeroDatos - 1) {}
    End Function

End Module
