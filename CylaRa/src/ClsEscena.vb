''' <summary>
''' Used alike for scenes, user functions and commands; ClsCentral keeps a separate list of this
''' type for each.
''' </summary>
Public Class ClsEscena
    ''' <summary>
    ''' Nombre que tendrá la escena
    ''' </summary>
    Public Nombre As String = "Reserva"
    Private imagenRuta As String

    Public CentralNumber As Byte
    Public Index As Byte

    Public Topic As String

    ''' <summary>
    ''' Instancia una escena
    ''' </summary>
    Sub New(Name As String, NumeroCentral As Byte, Number As Byte)
        Nombre = Name
        CentralNumber = NumeroCentral

        Index = Number
    End Sub

    ''' <summary>
    ''' Establece la imagen de la escena
    ''' </summary>
    ''' <returns>Envía una ruta de imagen para su representación en forma de ~/ ó http:// </returns>
    Public Property Image() As String
        Get
            ' An unset path, Nothing or empty, falls back to the default scene image.
            If imagenRuta = "" Then
                Return "~/Img/scene2.png"
            Else
                Return imagenRuta
            End If
        End Get
        Set(value As String)
            imagenRuta = value
        End Set
    End Property
End Class
