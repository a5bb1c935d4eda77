''' <summary>
''' Pairs a topic string with an element of one of five kinds and a byte-keyed table of text values;
''' the constructor only sets the kind.
''' </summary>
Public Class MQTTElement
    Public Topic As String = ""
    Public Type As MQQTTElementType = MQQTTElementType.UserFunction
    Public Element As Object
    Public Valores As New Dictionary(Of Byte, String)

    Public Sub New(Tipo As MQQTTElementType)
        Type = Tipo
    End Sub

    Enum MQQTTElementType
        Circuit
        Sensor
        Setpoint
        UserFunction
        Condicionado
    End Enum
End Class
