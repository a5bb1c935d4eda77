''' <summary>
''' Holds a named boolean condition tied to a central and index, and picks a checked or unchecked
''' image path from its state.
''' </summary>
Public Class ClsCondicionado
    Public Nombre As String = "Reserva"
    Public ImgOn = "~/Img/CheckOn.png"
    Public ImgOff = "~/Img/checkoff.png"
    Public Topic As String
    Public CentralNumber As Short
    Public Index As Byte
    Private val As Boolean = False


    Sub New(Name As String, NumeroCentral As Byte, Number As Byte)
        Nombre = Name
        CentralNumber = NumeroCentral
        Index = Number
    End Sub

    ''' <summary>
    ''' ClsCentral.UdpDataIn calls this for each ENCON packet byte. Any byte above 1 means True,
    ''' while 0 and 1 both mean False; for example, 2 gives True.
    ''' </summary>
    Public Sub Byte_Valor(by As Byte)
        If by > 1 Then
            Valor = True
        Else
            Valor = False
        End If
    End Sub
    Public Property Valor() As Boolean
        Get
            Return val
        End Get
        Set(ByVal value As Boolean)

            val = value


        End Set
    End Property

    Public ReadOnly Property Imagen() As String
        Get
            If val Then
                Return ImgOn
            Else
                Return ImgOff
            End If
        End Get
    End Property
End Class
