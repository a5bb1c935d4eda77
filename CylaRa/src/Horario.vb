''' <summary>
''' Holds one scheduled action: a time in Hora and Minuto, an index into Inst.Centrales and a
''' DeviceNumber whose range picks the device kind. Below 30 it is a circuit index, 30–39 a scene,
''' 40–49 a conditioned item and 50 up a user function, each offset by its base, so 42 means
''' Condicionados(2). Value defaults to 66, and only circuits turn it into text. Conditioned items
''' show ImgOn only when Value is 1. OrderValue sorts by time, so 7:05 gives 705, which TimeToString
''' shows as "07:05".
''' </summary>
Public Class Horario
    '################################################################################
    Public Enum Horarios_type As Byte
        Circuito = 0
        Condicionado = 1
        Escena = 2
        FuncionEspecial = 3
    End Enum
    '################################################################################
    Public Hora As Byte
    Public Minuto As Byte
    Public Central As Integer
    Public DeviceNumber As Byte
    Public Value As Byte

    Public Sub New(CentralIndex As Integer, Hour As Byte, Minute As Byte, NumeroDevice As Byte, Optional Valor As Byte = 66)
        Hora = Hour
        Minuto = Minute
        Central = CentralIndex
        DeviceNumber = NumeroDevice
        Value = Valor

    End Sub

    Public ReadOnly Property TimeToString
        Get
            Return Hora.ToString.PadLeft(2, "0") & ":" & Minuto.ToString.PadLeft(2, "0")
        End Get
    End Property

    Public ReadOnly Property Device_Name As String
        Get
            If DeviceNumber < 30 Then
                Return Inst.Centrales(Central).Circuitos(DeviceNumber).Nombre
            ElseIf DeviceNumber < 40 Then
                Return Inst.Centrales(Central).Escenas(DeviceNumber - 30).Nombre
            ElseIf DeviceNumber < 50 Then
                Return Inst.Centrales(Central).Condicionados(DeviceNumber - 40).Nombre
            Else
                Return Inst.Centrales(Central).UserFuncions(DeviceNumber - 50).Nombre
            End If
        End Get
    End Property

    Public ReadOnly Property ValorText As String
        Get
            If DeviceNumber < 30 Then
                Return Inst.Centrales(Central).Circuitos(DeviceNumber).ValueText(Value)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property Tipo As Horarios_type
        Get
            If DeviceNumber < 30 Then
                Return Horarios_type.Circuito
            ElseIf DeviceNumber < 40 Then
                Return Horarios_type.Escena
            ElseIf DeviceNumber < 50 Then
                Return Horarios_type.Condicionado
            Else
                Return Horarios_type.FuncionEspecial
            End If
        End Get
    End Property
    Public ReadOnly Property OrderValue As Integer
        Get
            Return Hora * 100 + Minuto
        End Get
    End Property

    Public ReadOnly Property ImgEstado As String
        Get
            If DeviceNumber < 30 Then
                Return Inst.Centrales(Central).Circuitos(DeviceNumber).ImgEstado(Value)
            ElseIf DeviceNumber < 40 Then
                Return Inst.Centrales(Central).Escenas(DeviceNumber - 30).Image
            ElseIf DeviceNumber < 50 Then
                If Value = 1 Then
                    Return Inst.Centrales(Central).Condicionados(DeviceNumber - 40).ImgOn
                Else
                    Return Inst.Centrales(Central).Condicionados(DeviceNumber - 40).ImgOff
                End If
            Else
                Return Inst.Centrales(Central).UserFuncions(DeviceNumber - 50).Image
            End If
        End Get
    End Property

    Public ReadOnly Property Device_Index As Byte
        Get
            If DeviceNumber < 30 Then
                Return DeviceNumber
            ElseIf DeviceNumber < 40 Then
                Return DeviceNumber - 30
            ElseIf DeviceNumber < 50 Then
                Return DeviceNumber - 40
            Else
                Return DeviceNumber - 50
            End If
        End Get
    End Property
End Class
