''' <summary>
''' Holds a named numeric set value with a unit and an allowed range, plus an image path that falls
''' back to a generic one. ClsCentral.UdpDataIn fills Valor from two-byte SEPOI pairs.
''' </summary>
Public Class ClsConsigna
    Public Nombre As String = "Reserva"
    Private imagenRuta As String
    Public CentralNumber As Byte
    Public Index As Byte
    Public Unidad As String
    Public Minimo As Integer = 0
    Public Maximo As Integer = 31000
    Private val As Integer
    Public Topic As String


    Public ReadOnly Property ValueText As String
        Get
            Return val.ToString & " " & Unidad
        End Get
    End Property
    Public Property Valor() As Integer
        Get
            Return val
        End Get

        Set(ByVal value As Integer)
            ' Values outside Minimo to Maximo (0 to 31000 by default) are silently dropped. For
            ' example, SEPOI bytes 11 and 2 decode to 10 + (1 << 8) = 266, which is kept.
            If value >= Minimo And value <= Maximo Then val = value
        End Set
    End Property

    Sub New(Name As String, NumeroCentral As Byte, Number As Byte)
        Nombre = Name
        CentralNumber = NumeroCentral
        Index = Number
    End Sub

    Public Property Image() As String
        Get

            ' In VB, comparing Nothing to "" is True, so an unset path also gets the generic
            ' image.
            If imagenRuta = "" Then
                Return "~/Img/s_generico.png"
            Else
                Return imagenRuta
            End If
        End Get
        Set(value As String)


            imagenRuta = value
        End Set
    End Property

End Class
