Imports System.Net
''' <summary>
''' Clase GaldaRo
''' </summary>
Public Class ClsCentral
    ''' <summary>
    ''' Tipos de Central
    ''' </summary>
    Public Enum Tipos As Byte
        GaldaRo = 0
        MQTT = 1
    End Enum
    ''' <summary>
    ''' Tipo de Central
    ''' </summary>
    Public Tipo As Tipos = 0
    ''' <summary>
    ''' IP Local del GaldaRo
    ''' </summary>
    Public Ip As String
    ''' <summary>
    ''' IP Local del GaldaRo
    ''' </summary>
    Public IpB As IPAddress
    ''' <summary>
    ''' Puerto Local del GaldaRo
    ''' </summary>
    Public Port As Integer
    ''' <summary>
    ''' Nombre Local del GaldaRo
    ''' </summary>
    Public Nombre As String
    ''' <summary>
    ''' Número del GaldaRo 
    ''' </summary>
    Public Index As Byte

    Public Key As String

    Public ConexionSegura As Boolean = False


    Public Sensores As New List(Of ClsSensor)

    Public Escenas As New List(Of ClsEscena)

    Public UserFuncions As New List(Of ClsEscena)

    Public Comandos As New List(Of ClsEscena)

    Public Circuitos As New List(Of ClsCircuito)

    Public Alarmas As New List(Of ClsAlarma)

    Public Condicionados As New List(Of ClsCondicionado)

    Public Consignas As New List(Of ClsConsigna)

    Public Imagen As String = "~/Img/home.png"


    ''' <summary>
    ''' Nueva instancia de un GaldaRo
    ''' </summary>
    ''' <param name="Name">Nombre del circuito</param>
    ''' <param name="IpAdrr">IP del GaldaRo</param>
    ''' <param name="Puerto">Puerto de Comunicación</param>
    ''' <param name="Pass">Password del GaldaRo</param>
    ''' <param name="KeySegura">Establece si la conexión es segura</param>
    ''' <param name="ind">Número de central asignado</param>
    Sub New(Name As String, IpAdrr As String, Puerto As Integer, Pass As String, KeySegura As Boolean, ind As Byte)
        If Not IsNothing(IpAdrr) Then
            Ip = IpAdrr
            ' Only strings longer than 8 characters are parsed into IpB; shorter ones leave IpB as
            ' Nothing. Parse throws on a malformed address.
            If IpAdrr.Length > 8 Then

                IpB = System.Net.IPAddress.Parse(Ip)
            End If


        End If

        Nombre = Name
        Port = Puerto
        Index = ind
        Key = Pass
        ' Secure mode needs both the flag and a key of exactly 8 characters; otherwise no key is
        ' appended to frames.
        If Pass.Length = 8 And KeySegura = True Then
            ConexionSegura = True
        Else
            ConexionSegura = False
        End If
    End Sub

    ''' <summary>
    ''' Completa la trama con los últimos 8 caracteres correspondientes al código de seguridad que ocupa los ultimos 8 lugares de la trama
    ''' </summary>
    ''' <param name="datos">Trama a recompletar</param>
    ''' <returns>Trama completa, si ConexionSegura = True</returns>
    Function CompletarTrama(datos As Byte()) As Byte()
        If ConexionSegura Then
            Dim le As Integer = datos.Length
            ' Grows the array by the key length and keeps the original bytes. Example: a 10-byte
            ' frame becomes 18 bytes, with the key in positions 10 to 17.
            ReDim Preserve datos(le + Key.Length - 1)
            For I As Integer = 0 To Key.Length - 1


                ' Each character becomes one byte; CByte throws OverflowException for a character
                ' code above 255.
                datos(le + I) = CByte(AscW(Key.Chars(I)))

            Next
        End If
        Return datos
    End Function
    ''' <summary>
    ''' Genera una trama en Byte() a partir de un String
    ''' </summary>
    ''' <param name="Datos">Cadena de caracteres a convertir</param>
    ''' <returns>Trama en Byte()</returns>
    Function CompletarTrama(Datos As String) As Byte()
        Dim str As String
        If ConexionSegura Then
            str = Datos & Key
        Else
            str = Datos
        End If
        Dim Salida(str.Length - 1) As Byte
        For I As Integer = 0 To str.Length - 1
            ' Same one-byte-per-character rule: text must hold only codes 0 to 255.
            Salida(I) = CByte(AscW(str(I)))
        Next
        Return Salida
    End Function
    ''' <summary>
    ''' Establece los valores de los circuitos a partir de la trama entrante del GaldaRo
    ''' </summary>
    ''' <param name="Packet">Trama de entrada</param>
    Sub UdpDataIn(Packet As Byte())
        ' The ASCII text is used only to match the frame prefix; values are read from the raw
        ' bytes.
        Dim DatosTexto As String = System.Text.Encoding.ASCII.GetString(Packet)

        If DatosTexto.StartsWith("VVAL") Or DatosTexto.StartsWith("EVAL") Then
            For I As Integer = 4 To Packet.Length - 1
                ' The first byte after the 4-character prefix maps to circuit 0; bytes beyond the
                ' circuit count are ignored.
                If I - 4 >= Circuitos.Count Then Return
                ' Each byte arrives offset by one. Example: byte 1 gives 0, and byte 0 wraps to
                ' 255.
                Dim n As Integer = Packet(I) - 1
                If n < 0 Then
                    n = n + 256
                End If
                Circuitos(I - 4).Valor = n


            Next
        ElseIf DatosTexto.StartsWith("SEPOI") Then
            Dim Index As Byte = 5
            Dim I As Byte = 0
            ' Each setpoint takes two bytes, low then high, starting after the 5-character prefix.
            While Index < Packet.Length And I < Consignas.Count
                Dim valor As Short = Packet(Index) And 255
                ' A byte below 255 carries a +1 offset; 255 is kept as is. Example: bytes 11 and 2
                ' give 10 Or (1 << 8) = 266.
                If valor < 255 Then valor -= 1

                Index += 1
                Dim v2 As Short = Packet(Index) And 255
                If v2 < 255 Then v2 -= 1
                v2 <<= 8
                valor = valor Or v2


                Index += 1
                ' ClsConsigna ignores values outside Minimo to Maximo, so such a reading leaves
                ' the previous value.
                Consignas(I).Valor = valor
                I += 1
            End While
        ElseIf DatosTexto.StartsWith("ESAL") Then
            For I As Integer = 4 To Packet.Length - 1
                If Alarmas.Count <= I - 4 Then Return
                ' Alarm bytes are passed without offset; ClsAlarma keeps only 1 to 4.
                Alarmas(I - 4).Valor = Packet(I)


            Next
        ElseIf DatosTexto.StartsWith("ENCON") Then
            For I As Integer = 5 To Packet.Length - 1
                If Condicionados.Count <= I - 5 Then Return
                ' Byte_Valor turns 0 and 1 into False and anything greater into True.
                Condicionados(I - 5).Byte_Valor(Packet(I))


            Next
        ElseIf DatosTexto.StartsWith("VESC") Then
            ' Sensor values use the same two-byte encoding as SEPOI, but start after a 4-character
            ' prefix.
            Dim Index As Byte = 4
            Dim I As Byte = 0
            While Index < Packet.Length And I < Sensores.Count
                Dim valor As Short = Packet(Index) And 255
                If valor < 255 Then valor -= 1

                Index += 1
                Dim v2 As Short = Packet(Index) And 255
                If v2 < 255 Then v2 -= 1
                v2 <<= 8
                valor = valor Or v2


                Index += 1
                Sensores(I).Val = valor
                I += 1
            End While
        End If


    End Sub
End Class
