''' <summary>
''' Holds one alarm's name, central number, index and a state byte, and maps that state to an image
''' path. Valor keeps only values 1 to 4 and starts at 1. ClsCentral.UdpDataIn writes raw ESAL
''' packet bytes into it.
''' </summary>
Public Class ClsAlarma
    Public Nombre As String = "Reserva"
    Public ImgReposo = "~/Img/alarmaoff.png"
    Public ImgOn = "~/Img/alarmaon.gif"
    Public ImgDes = "~/Img/alarmades.png"
    Public CentralNumber As Byte
    Public Index As Byte
    Private val As Byte = 1

    Sub New(Name As String, NumeroCentral As Byte, Number As Byte)
        Nombre = Name
        CentralNumber = NumeroCentral
        Index = Number
    End Sub

    Public Property Valor() As Byte
        Get
            Return val
        End Get
        Set(ByVal value As Byte)
            ' Bytes outside 1 to 4, such as 0 or 5, are ignored, so the previous state stays.
            If value > 0 And value < 5 Then
                val = value
            End If

        End Set
    End Property

    Public ReadOnly Property Imagen() As String
        Get
            ' 1 gives ImgDes, 2 gives ImgReposo, and 3 or 4 (the only other values Valor can hold)
            ' give ImgOn.
            Select Case Valor
                Case 1
                    Return ImgDes
                Case 2
                    Return ImgReposo
                Case Else
                    Return ImgOn
            End Select
        End Get
    End Property
End Class
