''' <summary>
''' Holds one sensor's name, type, central number, index and raw integer reading, and derives a
''' display unit, a scaled value and an icon path from its type. The constructor sets the identity
''' fields, while Val and Topic stay at their defaults until other code assigns them. Valor passes
''' Val through CalcularValor, which chooses a scale by Tipo. Unidad and Imagen choose strings by
''' the same Tipo, so changing a sensor's type changes all three results together.
''' </summary>
Public Class ClsSensor
    Public Enum Tipos As Byte
        Sensor_Temperature = 1
        Sensor_Humidity = 2
        Sensor_Lux = 3
        Sensor_Generic = 4
        Sensor_Float = 5
    End Enum
    Public Nombre As String
    Public Tipo As Tipos
    ''' <summary>
    ''' Raw reading; lux and generic sensors show it unchanged, so 350 on a lux sensor reads 350
    ''' lux.
    ''' </summary>
    Public Val As Integer
    Public CentralNumber As Byte
    Public Index As Byte
    Public Topic As String

    ''' <summary>
    ''' Val starts at 0 and Topic at Nothing until assigned.
    ''' </summary>
    Public Sub New(Name As String, type As Tipos, NumeroCentral As Byte, Number As Byte)
        Nombre = Name
        Tipo = type
        CentralNumber = NumeroCentral
        Index = Number
    End Sub
    ''' <summary>
    ''' Generic and float sensors have no unit.
    ''' </summary>
    ReadOnly Property Unidad As String
        Get
            ' Because Tipos is Byte-based, Tipo can hold a value with no named member, which also
            ' lands in Case Else.
            Select Case Tipo
                Case Tipos.Sensor_Humidity
                    Return "%"
                Case Tipos.Sensor_Lux
                    Return "lux"
                Case Tipos.Sensor_Temperature
                    Return "ºC"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Raw readings are stored in tenths for temperature, humidity and float, so 215 reads 21.5.
    ''' </summary>
    ReadOnly Property Valor As Double
        Get
            Return CalcularValor(Val)
        End Get
    End Property
    ''' <summary>
    ''' The Integer Val is narrowed to Int16 here. A reading outside -32768..32767 raises an
    ''' overflow error.
    ''' </summary>
    Public Function CalcularValor(valor As Int16) As Double
        ' Dividing by 10 gives a Double, so -5 becomes -0.5 rather than being truncated to an
        ' integer.
        Select Case Tipo
            Case ClsSensor.Tipos.Sensor_Generic
                Return valor
            Case ClsSensor.Tipos.Sensor_Float
                Return valor / 10
            Case ClsSensor.Tipos.Sensor_Humidity
                Return valor / 10
            Case ClsSensor.Tipos.Sensor_Lux
                Return valor
            Case ClsSensor.Tipos.Sensor_Temperature
                Return valor / 10
            Case Else
                Return Val
        End Select
    End Function
    ReadOnly Property Imagen As String
        Get
            ' Float and unknown types share the generic icon.
            Select Case Tipo
                Case ClsSensor.Tipos.Sensor_Generic
                    Return "~/Img/s_generico.png"
                Case ClsSensor.Tipos.Sensor_Float
                    Return "~/Img/s_generico.png"
                Case ClsSensor.Tipos.Sensor_Humidity
                    Return "~/Img/s_humedad.png"
                Case ClsSensor.Tipos.Sensor_Lux
                    Return "~/Img/lux.png"
                Case ClsSensor.Tipos.Sensor_Temperature
                    Return "~/Img/temperatura.png"
                Case Else
                    Return "~/Img/s_generico.png"
            End Select
        End Get
    End Property

End Class
