' Polls Modbus RTU energy analyzers over a serial port. IniCOM reads the slave count and port
' settings from a config file, opens the port and starts BucleCom on its own thread. BucleCom
' makes one Analizador per slave, routes its load-shedding events to the form, then reads each
' slave in turn by its Tipo and stores scaled values. Read and Write frame requests with a CRC and
' use RecepcionDatos to collect the reply into TramaEntrada. StopCom clears ComunicaionOK, which
' ends the loop.
Imports System.IO.Ports
Imports System.IO
Imports System.Threading

Module ComAnalizador
    Public WithEvents Puerto As New SerialPort
    Public ComunicaionOK As Boolean
    Public SlaveNumber As Integer = 0
    Private BucleComunicacion As Thread
    Private TramaEntrada As List(Of Byte)
    Public Analizadores As New List(Of Analizador)
    Dim Frm As Form1
    ''' <summary>
    ''' The file holds, one per line: slave count, port name, baud rate, parity name, data bits and
    ''' stop bits ("Ninguno", "1" or "2").
    ''' </summary>
    Const Ruta = "C:\Users\Public\Documents\log\ConfigConModBus.cfg"
    Public Sub Inicio(Form As Form1)
        Frm = Form
        IniCOM()
    End Sub


    Public Sub IniCOM()
        Dim LectorArchivo As StreamReader = Nothing
        Try
            ' With no file nothing is opened and ComunicaionOK keeps its previous value.
            If File.Exists(Ruta) Then
                LectorArchivo = New StreamReader(Ruta)
                SlaveNumber = CInt(LectorArchivo.ReadLine())
                ' A count of zero or less, or a port name not currently present, leaves
                ' communication off.
                If SlaveNumber > 0 Then
                    Dim PuertoName As String = LectorArchivo.ReadLine()
                    If (SerialPort.GetPortNames()).Contains(PuertoName) Then
                        Puerto.PortName = PuertoName
                        Puerto.BaudRate = CInt(LectorArchivo.ReadLine())
                        ' Unrecognised parity or stop-bits text leaves the port's current setting
                        ' unchanged.
                        Select Case LectorArchivo.ReadLine()
                            Case "Even" : Puerto.Parity = Parity.Even
                            Case "Mark" : Puerto.Parity = Parity.Mark
                            Case "None" : Puerto.Parity = Parity.None
                            Case "Odd" : Puerto.Parity = Parity.Odd
                            Case "Space" : Puerto.Parity = Parity.Space
                        End Select
                        Puerto.DataBits = CInt(LectorArchivo.ReadLine())
                        Select Case LectorArchivo.ReadLine()
                            Case "Ninguno" : Puerto.StopBits = StopBits.None
                            Case "1" : Puerto.StopBits = StopBits.One
                            Case "2" : Puerto.StopBits = StopBits.Two
                        End Select
                        Puerto.ReadTimeout = 1000
                        Puerto.Open()
                        ' Set before the thread starts, since BucleCom runs only while this is
                        ' True and Read and Write refuse to send otherwise.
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
            End If
        Catch ex As Exception
            ComunicaionOK = False
            Puerto.Close()
            If Not IsNothing(LectorArchivo) Then LectorArchivo.Close()
            ComunicaionOK = False
        End Try
    End Sub

    Public Sub StopCom()
        ComunicaionOK = False
        ' The loop tests the flag only after a whole slave has been handled, so this pause lets a
        ' cycle in progress move on before the port is closed.
        Thread.Sleep(4000)
        If Not IsNothing(Puerto) Then
            If Puerto.IsOpen Then Puerto.Close()
        End If
    End Sub

    Private Sub Deslatre_Inicio(ByRef an As Analizador)
        Frm.InicioDeslastre(an)
    End Sub

    Private Sub Deslatre_Fin(ByRef an As Analizador)
        Frm.FinDeslastre(an)
    End Sub
    Private Sub BucleCom()
        ' This is both the Modbus slave address and one more than the list index, so slaves are
        ' addressed 1 to SlaveNumber.
        Dim AnalizadorSlave As Byte = 1
        Analizadores.Clear()
        For c = 1 To SlaveNumber
            Dim an As New Analizador(c)
            an.Number = c
            Analizadores.Add(an)
            AddHandler an.Deslatre_Start, AddressOf Deslatre_Inicio
            AddHandler an.Deslatre_End, AddressOf Deslatre_Fin
        Next
        While ComunicaionOK
            Select Case Analizadores(AnalizadorSlave - 1).Tipo
                ' Function 4 reads input registers; each value is two registers, i.e. four bytes
                ' of a float, at register addresses 0, 6, 12, 18, 30 and 70. A failed Read returns
                ' 101 bytes, so the length test keeps the previous value.
                Case Analizador.TipoAnalizador.SDM120
                    Dim dato() As Byte = Read(AnalizadorSlave, 4, 0, 2)
                    If dato.Length = 4 Then Analizadores(AnalizadorSlave - 1).VOLTAGE = ConvertDatasToSingle(dato)
                    Thread.Sleep(500)
                    dato = Read(AnalizadorSlave, 4, 6, 2)
                    If dato.Length = 4 Then Analizadores(AnalizadorSlave - 1).CURRENT = ConvertDatasToSingle(dato)
                    Thread.Sleep(500)
                    dato = Read(AnalizadorSlave, 4, 12, 2)
                    If dato.Length = 4 Then Analizadores(AnalizadorSlave - 1).POWER = ConvertDatasToSingle(dato)
                    Thread.Sleep(500)
                    dato = Read(AnalizadorSlave, 4, 18, 2)
                    If dato.Length = 4 Then Analizadores(AnalizadorSlave - 1).VOLTAMPS = ConvertDatasToSingle(dato)
                    Thread.Sleep(500)
                    dato = Read(AnalizadorSlave, 4, 30, 2)
                    If dato.Length = 4 Then Analizadores(AnalizadorSlave - 1).PFACTOR = ConvertDatasToSingle(dato)
                    Thread.Sleep(500)
                    dato = Read(AnalizadorSlave, 4, 70, 2)
                    If dato.Length = 4 Then Analizadores(AnalizadorSlave - 1).FREQUENCY = ConvertDatasToSingle(dato)
                    Thread.Sleep(2500)
                Case Analizador.TipoAnalizador.CIRCUITOR_MINI
                    ' Function 3 reads 12 registers from address 30: 24 bytes holding six 32-bit
                    ' integers. The divisions scale them, e.g. 00 00 01 F4 is 500, which becomes
                    ' frequency 50.0.
                    Dim dato() As Byte = Read(AnalizadorSlave, 3, 30, 12)
                    If dato.Length = 24 Then
                        Analizadores(AnalizadorSlave - 1).POWER = ConvertDatasToInt(dato(0), dato(1), dato(2), dato(3))
                        Analizadores(AnalizadorSlave - 1).INDUCTIVA = ConvertDatasToInt(dato(4), dato(5), dato(6), dato(7))
                        Analizadores(AnalizadorSlave - 1).CAPACITIVA = ConvertDatasToInt(dato(8), dato(9), dato(10), dato(11))
                        Analizadores(AnalizadorSlave - 1).COSENO = ConvertDatasToInt(dato(12), dato(13), dato(14), dato(15)) / 100
                        Analizadores(AnalizadorSlave - 1).PFACTOR = ConvertDatasToInt(dato(16), dato(17), dato(18), dato(19)) / 100
                        Analizadores(AnalizadorSlave - 1).FREQUENCY = ConvertDatasToInt(dato(20), dato(21), dato(22), dato(23)) / 10
                    End If
                    Thread.Sleep(100)
                    ' Three phase blocks at addresses 0, 10 and 20, each 10 registers holding five
                    ' integers: volts /10, amps /1000, active and reactive power, power factor
                    ' /100.
                    For i = 0 To 2
                        dato = Read(AnalizadorSlave, 3, i * 10, 10)
                        If dato.Length = 20 Then
                            Analizadores(AnalizadorSlave - 1).VOLT(i) = ConvertDatasToInt(dato(0), dato(1), dato(2), dato(3)) / 10
                            Analizadores(AnalizadorSlave - 1).AMP(i) = ConvertDatasToInt(dato(4), dato(5), dato(6), dato(7)) / 1000
                            Analizadores(AnalizadorSlave - 1).PActiva(i) = ConvertDatasToInt(dato(8), dato(9), dato(10), dato(11))
                            Analizadores(AnalizadorSlave - 1).PReactiva(i) = ConvertDatasToInt(dato(12), dato(13), dato(14), dato(15))
                            Analizadores(AnalizadorSlave - 1).PF(i) = ConvertDatasToInt(dato(16), dato(17), dato(18), dato(19)) / 100
                        End If
                        Thread.Sleep(100)
                    Next
                    ' Totals are rebuilt from the stored phase values even when a phase read
                    ' failed. Example: 230, 231, 229 V average 230; 1.5 + 2 + 0.5 A gives 4 A and
                    ' 920 VA.
                    Analizadores(AnalizadorSlave - 1).CURRENT = Analizadores(AnalizadorSlave - 1).AMP(0) + Analizadores(AnalizadorSlave - 1).AMP(1) + Analizadores(AnalizadorSlave - 1).AMP(2)
                    Analizadores(AnalizadorSlave - 1).VOLTAGE = (Analizadores(AnalizadorSlave - 1).VOLT(0) + Analizadores(AnalizadorSlave - 1).VOLT(1) + Analizadores(AnalizadorSlave - 1).VOLT(2)) / 3
                    Analizadores(AnalizadorSlave - 1).VOLTAMPS = Analizadores(AnalizadorSlave - 1).CURRENT * Analizadores(AnalizadorSlave - 1).VOLTAGE
            End Select
            AnalizadorSlave += 1
            If AnalizadorSlave > Analizadores.Count Then AnalizadorSlave = 1
        End While
    End Sub


    ''' <summary>
    ''' Polls every 100 ms and resets the idle counter whenever bytes arrive; after 26 idle polls it
    ''' discards the input and fails. It succeeds once more than 6 bytes are held and the last two
    ''' match the CRC of the rest, leaving the whole frame in TramaEntrada.
    ''' </summary>
    Private Function RecepcionDatos() As Boolean
        Dim salir As Boolean
        Dim contsalir As Integer
        Try
            TramaEntrada = New List(Of Byte)
            While salir = False
                Thread.Sleep(100)
                contsalir += 1
                If contsalir > 25 Then
                    Thread.Sleep(100)
                    Puerto.DiscardInBuffer()
                    Return False
                End If
                If Puerto.BytesToRead > 0 Then
                    contsalir = 0
                    While Puerto.BytesToRead > 0
                        TramaEntrada.Add(CByte(Puerto.ReadByte()))
                    End While
                    If TramaEntrada.Count > 6 Then
                        Dim CRC_C As String = Hex(CRC(TramaEntrada.ToArray, TramaEntrada.Count - 2)).Trim.PadLeft(4, "0")
                        ' The frame carries the CRC low byte first, so the last byte is read as
                        ' the high half: computed &H1234 is "1234" and a frame ending 34 12 gives
                        ' the same text.
                        Dim CRC_R As String = Hex(TramaEntrada(TramaEntrada.Count - 1)).PadLeft(2, "0") & Hex(TramaEntrada(TramaEntrada.Count - 2)).PadLeft(2, "0")
                        If CRC_C = CRC_R Then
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
    ''' Frame: slave, function, start address high/low, register count high/low, byte count, each
    ''' value high/low, then CRC. It is sent up to 3 times; more than 127 values makes CByte throw,
    ''' so the call returns False.
    ''' </summary>
    Private Function Write(NEsclavo As Byte, Funcion As Byte, DireccionIni As Integer, Valores() As Integer) As Boolean
        Dim ok As Boolean
        Dim cont As Integer
        Try
            If Not ComunicaionOK Then Return False
            Dim DatosEnv As New List(Of Byte)
            Dim datBytes(1) As Byte
            DatosEnv.Add(NEsclavo) 'Numero Esclavo
            DatosEnv.Add(Funcion) 'Funcion
            datBytes = ExtraerByte(DireccionIni)
            DatosEnv.Add(datBytes(1))  'Direccion Inicial
            DatosEnv.Add(datBytes(0))
            datBytes = ExtraerByte(Valores.Count)
            DatosEnv.Add(datBytes(1)) 'Registros
            DatosEnv.Add(datBytes(0))
            DatosEnv.Add(CByte(Valores.Count * 2)) 'bytes
            For c = 0 To (Valores.Count - 1)
                datBytes = ExtraerByte(Valores(c))
                DatosEnv.Add(datBytes(1))  'Valores
                DatosEnv.Add(datBytes(0))
            Next
            Dim CRC_C As String = Hex(CRC(DatosEnv.ToArray, DatosEnv.Count)).Trim.PadLeft(4, "0")
            ' The last two hex digits are the low byte, sent before the high byte.
            DatosEnv.Add(CByte("&H" & CRC_C(2) & CRC_C(3)))
            DatosEnv.Add(CByte("&H" & CRC_C(0) & CRC_C(1)))
            While Not ok And cont < 3
                Puerto.Write(DatosEnv.ToArray, 0, DatosEnv.Count)
                ok = RecepcionDatos()
                cont += 1
            End While
            Return ok
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the fixed 8-byte frame of slave, function, address, value and CRC, sending it up to 3
    ''' times until a reply passes the CRC check.
    ''' </summary>
    Private Function Write(NEsclavo As Byte, Funcion As Byte, DireccionIni As Integer, Valor As Integer) As Boolean
        Dim ok As Boolean
        Dim cont As Integer
        Try
            If Not ComunicaionOK Then Return False
            Dim DatosEnv As New List(Of Byte)
            Dim datBytes(1) As Byte
            DatosEnv.Add(NEsclavo) 'Numero Esclavo
            DatosEnv.Add(Funcion) 'Funcion
            datBytes = ExtraerByte(DireccionIni)
            DatosEnv.Add(datBytes(1))  'Direccion Inicial
            DatosEnv.Add(datBytes(0))
            datBytes = ExtraerByte(Valor)
            DatosEnv.Add(datBytes(1)) 'Registros
            DatosEnv.Add(datBytes(0))
            Dim CRC_C As String = Hex(CRC(DatosEnv.ToArray, 6)).Trim.PadLeft(4, "0")
            DatosEnv.Add(CByte("&H" & CRC_C(2) & CRC_C(3)))
            DatosEnv.Add(CByte("&H" & CRC_C(0) & CRC_C(1)))
            While Not ok And cont < 3
                Puerto.Write(DatosEnv.ToArray, 0, 8)
                ok = RecepcionDatos()
                cont += 1
            End While
            Return ok
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the 8-byte request up to 4 times. On success it returns only the data bytes. On any
    ''' failure it returns a zeroed 101-element array, which callers reject by its length.
    ''' </summary>
    Private Function Read(NEsclavo As Byte, Funcion As Byte, DireccionIni As Integer, NumeroDatos As Integer) As Byte()
        Dim ok As Boolean
        Dim cont As Integer
        Try
            If Not ComunicaionOK Then
                Dim error1(100) As Byte
                Return error1
            End If
            Dim datBytes(1) As Byte
            Dim datos(7) As Byte
            datos(0) = NEsclavo
            datos(1) = Funcion
            datBytes = ExtraerByte(DireccionIni)
            datos(2) = datBytes(1)  'Direccion Inicial
            datos(3) = datBytes(0)
            datBytes = ExtraerByte(NumeroDatos)
            datos(4) = datBytes(1)  'Numero de datos
            datos(5) = datBytes(0)
            Dim CRC_C As String = Hex(CRC(datos, 6)).Trim.PadLeft(4, "0")
            datos(6) = CByte("&H" & CRC_C(2) & CRC_C(3))
            datos(7) = CByte("&H" & CRC_C(0) & CRC_C(1))
            While Not ok And cont < 4
                Puerto.Write(datos, 0, 8)
                ok = RecepcionDatos()
                cont += 1
            End While
            If ok Then
                ' Strips slave, function and byte count, then the CRC: a 9-byte reply to a
                ' 2-register read leaves 4 bytes.
                TramaEntrada.RemoveRange(0, 3)
                TramaEntrada.RemoveRange(TramaEntrada.Count - 2, 2)
                Return TramaEntrada.ToArray
            Else
                Dim error1(100) As Byte
                Return error1
            End If
        Catch ex As Exception
            Dim error1(100) As Byte
            Return error1
        End Try
    End Function

    ''' <summary>
    ''' b1 is the most significant byte; reversing suits the little-endian order BitConverter uses
    ''' on common hosts. A leading byte of &amp;H80 or more gives a negative value.
    ''' </summary>
    Private Function ConvertDatasToInt(b1 As Byte, b2 As Byte, b3 As Byte, b4 As Byte) As Integer
        Dim data(3) As Byte
        data(0) = b4
        data(1) = b3
        data(2) = b2
        data(3) = b1
        Return BitConverter.ToInt32(data, 0)
    End Function

    Private Function ConvertDatasToInt(b1 As Byte, b2 As Byte) As Integer
        ' Only b2 is padded to two digits, e.g. 01 and 05 make "&H105", which is 261.
        Return CInt("&H" & Hex(b1) & Hex(b2).PadLeft(2, "0"))
    End Function

    Private Function ConvertDatasToSingle(byte1 As Byte, byte2 As Byte, byte3 As Byte, byte4 As Byte) As Single
        Dim data(3) As Byte
        data(0) = byte1
        data(1) = byte2
        data(2) = byte3
        data(3) = byte4
        Return ConvertDatasToSingle(data)
    End Function

    ''' <summary>
    ''' data(0) is the most significant byte of the float; reversal puts it last for BitConverter.
    ''' Example: 43 66 00 00 gives 230.0. Fewer than four bytes makes indexing throw, so it returns
    ''' 0.
    ''' </summary>
    Private Function ConvertDatasToSingle(data() As Byte) As Single
        Try
            Dim hx As String = Hex(data(0)).PadLeft(2, "0") & Hex(data(1)).PadLeft(2, "0") & Hex(data(2)).PadLeft(2, "0") & Hex(data(3)).PadLeft(2, "0")
            Dim in1 As Integer = 0
            Dim in2 As Integer = 0
            Dim res_bytes(3) As Byte
            For in1 = 0 To hx.Length - 1 Step 2
                res_bytes(in2) = Byte.Parse(hx(in1) & hx(in1 + 1), Globalization.NumberStyles.HexNumber)
                in2 += 1
            Next
            Array.Reverse(res_bytes)
            Return BitConverter.ToSingle(res_bytes, 0)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Splits a 16-bit value into element 1 as the high byte and element 0 as the low byte: 300
    ''' becomes "012C", so &amp;H01 and &amp;H2C.
    ''' </summary>
    Private Function ExtraerByte(valor As Integer) As Byte()
        Dim s As String
        Dim DatosD(1) As Byte
        s = Hex(valor)
        s = s.Trim.PadLeft(4, "0")
        DatosD(1) = CByte("&H" & s(0) & s(1))
        DatosD(0) = CByte("&H" & s(2) & s(3))
        Return DatosD
    End Function

    ''' <summary>
    ''' Reflected CRC-16 with polynomial &amp;HA001, starting from &amp;HFFFF over the first mNum
    ''' bytes; the loop variable crc is the byte index, not the running value.
    ''' </summary>
    Private Function CRC16(ByVal MB_aray() As Byte, ByVal mNum As Integer) As Long
        Dim crc As Long = &H0
        Dim crc_d As UInteger = &H0
        Dim crc_r As UInteger = &HFFFF
        Dim IsFlag As Integer = &H0
        For crc = &H0 To mNum - 1
            crc_d = crc_r
            crc_r = crc_d Xor MB_aray(crc)
            For IsFlag = 0 To 7
                If (crc_r And &H1) = &H1 Then
                    crc_r = (crc_r >> &H1) Xor &HA001
                Else
                    crc_r = (crc_r >> &H1)
                End If
            Next
        Next
        Return (crc_r) And &HFFFF
    End Function

    Private Function CRC(buf() As Byte, lbuf As Integer) As Integer
        Dim crcValor As Integer = &HFFFF
        For buf_idx = 0 To lbuf - 1
            crcValor = crcValor Xor buf(buf_idx)
            For i = 0 To 7
                Dim flag As Integer = (crcValor And &H1)
                ' Clearing bit 0 makes the division exact, and masking with &H7FFF makes this a
                ' plain one-bit right shift.
                crcValor = (crcValor And &HFFFE) / 2 And &H7FFF
                If flag > 0 Then crcValor = crcValor Xor &HA001
            Next
        Next
        Return crcValor
    End Function
End Module
