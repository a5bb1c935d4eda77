''' <summary>
''' Describes one circuit of a central: its type, name, owning central, index, and a raw state byte
''' that ClsCentral.UdpDataIn fills from VVAL and EVAL packets. The type drives everything derived
''' from that byte: whether the circuit is shown, how the value is written as text, which image path
''' represents it, and whether it counts as digital. ValueText and ImgEstado each have two
''' overloads. One takes any byte and the other, with no parameter, applies it to the current Valor,
''' so callers can render other values with the same rules.
''' </summary>
Public Class ClsCircuito
    ''' <summary>
    ''' Tipos de Circuitos
    ''' </summary>
    Public Enum TiposCircuitos As Integer
        ''' <summary>
        ''' Members have no explicit values, so they are numbered from 0 in this order (Ado_Digital
        ''' = 0, Reserva = 21, SensorView = 30). The default Tipo of 0 is Ado_Digital, and inserting
        ''' or reordering members changes what stored numbers mean.
        ''' </summary>
        Ado_Digital
        Ado_3Etapas
        RGB
        Dimmer
        Enchufe
        Riego
        Riego_Temporizado
        Persiana
        Persiana2
        ConsignaTemp
        Frio
        Calor
        Puerta
        Toldo
        Valvula
        Ventilador
        Ventiladorx2
        Ventiladorx3
        Radiante
        Piloto
        Timer
        Reserva
        HomeTemperature
        TempNegative
        SetPoint_100
        SetPoint_200
        SetPoint_2000
        SetPoint_20000
        High_trigger
        Low_trigger
        SensorView
    End Enum
    ''' <summary>
    ''' Tipo de Circuito
    ''' </summary>
    Public Tipo As TiposCircuitos = 0
    ''' <summary>
    ''' Nombre del circuito del GaldaRo
    ''' </summary>
    Public Nombre As String
    ''' <summary>
    ''' Raw state byte. ClsCentral.UdpDataIn stores the received byte minus one here and wraps 0 to
    ''' 255, so a received 11 becomes 10.
    ''' </summary>
    Private estado As Byte = 0
    Private auxiliar As Integer = -1
    ''' <summary>
    ''' Número Identificador de la Central à la que pertenece el circuito
    ''' </summary>
    Public CentralNumber As Short
    ''' <summary>
    ''' Número identificador del circuito
    ''' </summary>
    Public Index As Byte

    Public Topic As String


    ''' <summary>
    ''' Reserva and SensorView circuits report False; every other type reports True.
    ''' </summary>
    Public ReadOnly Property Visible As Boolean
        Get
            If Tipo = TiposCircuitos.Reserva Or Tipo = TiposCircuitos.SensorView Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    ''' <summary>
    ''' No range check: any byte is stored, including 249 and 250, which the text and image code
    ''' treat specially.
    ''' </summary>
    Public Property Valor() As Byte
        Get
            Return estado
        End Get
        Set(ByVal value As Byte)
            estado = value


        End Set
    End Property

    ''' <summary>
    ''' 250 always yields empty text, whatever the type. Otherwise the type picks the format. Types
    ''' with Exit Select, and any type not listed, drop to the empty string at the end.
    ''' </summary>
    Public ReadOnly Property ValueText(Val As Byte) As String
        Get
            If Val = 250 Then
                Return ""
            Else


                Select Case Tipo
                    Case TiposCircuitos.ConsignaTemp
                        Return Val.ToString & " ºC"
                    Case TiposCircuitos.TempNegative
                        ' The byte holds the magnitude and the minus sign is added, so 5 gives "-5
                        ' ºC".
                        Return "-" & Val.ToString & " ºC"
                    Case TiposCircuitos.HomeTemperature
                        ' Adding the Integer 150 widens the byte, and / gives a Double, so the
                        ' text can carry one decimal. For example, 70 gives 22 ºC and 75 gives
                        ' 22.5 ºC, written with the current culture's decimal separator.
                        Return ((Val + 150) / 10) & " ºC"
                    Case TiposCircuitos.Persiana
                        Return Val.ToString & " %"
                    Case TiposCircuitos.Dimmer
                        Return Val.ToString & " %"
                    Case TiposCircuitos.Riego_Temporizado
                        Return Val.ToString
                    Case TiposCircuitos.Timer
                        Return Val.ToString
                    Case TiposCircuitos.SetPoint_100
                        Return Val.ToString
                    Case TiposCircuitos.SetPoint_200
                        Return Val.ToString
                    Case TiposCircuitos.SetPoint_2000
                        ' Multiplying by the Integer 10 widens the byte, so 200 gives 2000 without
                        ' overflowing Byte.
                        Return (Val * 10).ToString
                    Case TiposCircuitos.SetPoint_20000
                        ' Scaled by 100 in the same way, so 200 gives 20000.
                        Return (Val * 100).ToString
                    Case TiposCircuitos.Enchufe
                        Exit Select
                    Case TiposCircuitos.Riego
                        Exit Select
                    Case TiposCircuitos.Persiana2
                        Exit Select
                    Case TiposCircuitos.Reserva
                        Exit Select


                End Select


                ' Reached through Exit Select and by every type without its own Case.
                Return ""
            End If
        End Get

    End Property

    Public ReadOnly Property ValueText As String
        Get
            Return ValueText(Valor)
        End Get
    End Property

    ''' <summary>
    ''' Ado_Digital, RGB, Ado_3Etapas and Dimmer share ImgAlumbrado. Riego and Riego_Temporizado
    ''' share ImgRiego, both Persiana types share imgPersiana, ConsignaTemp and TempNegative share
    ''' ImgTemperature, and the three Ventilador types share imgVentilador. The other listed types
    ''' are decided inline.
    ''' </summary>
    Public ReadOnly Property ImgEstado(Val As Byte) As String
        Get
            Select Case Tipo
                Case TiposCircuitos.Ado_Digital
                    Return ImgAlumbrado(Val)
                Case TiposCircuitos.RGB
                    Return ImgAlumbrado(Val)
                Case TiposCircuitos.Ado_3Etapas
                    Return ImgAlumbrado(Val)
                Case TiposCircuitos.Dimmer
                    Return ImgAlumbrado(Val)
                Case TiposCircuitos.Riego
                    Return ImgRiego(Val)
                Case TiposCircuitos.Riego_Temporizado
                    Return ImgRiego(Val)
                Case TiposCircuitos.Persiana
                    Return imgPersiana(Val)
                Case TiposCircuitos.Persiana2
                    Return imgPersiana(Val)
                Case TiposCircuitos.ConsignaTemp
                    Return ImgTemperature(Val)
                Case TiposCircuitos.TempNegative
                    Return ImgTemperature(Val)
                Case TiposCircuitos.HomeTemperature
                    ' Uses a threshold rather than the 250 check, so every byte above 170,
                    ' including 249 and 250, picks the alternate image.
                    If Val > 170 Then
                        Return "http://domotica.example/Img/temperaturades.png"
                    Else
                        Return "http://domotica.example/Img/temperatura.png"
                    End If
                ' Like the other inline cases, 250, 249 and 0 each pick their own image, and every
                ' other byte picks the last one.
                Case TiposCircuitos.Frio
                    If Val = 250 Then
                        Return "http://domotica.example/Img/acondicionadodes.png"
                    ElseIf Val = 249 Then
                        Return "http://domotica.example/Img/acondicionadoal.png"

                    ElseIf Val = 0 Then
                        Return "http://domotica.example/Img/acondicionadooff.png"
                    Else
                        Return "http://domotica.example/Img/acondicionadoOn.png"
                    End If
                Case TiposCircuitos.Calor
                    If Val = 250 Then
                        Return "http://domotica.example/Img/calefacciondes.png"
                    ElseIf Val = 249 Then
                        Return "http://domotica.example/Img/calefaccional.png"


                    ElseIf Val = 0 Then
                        Return "http://domotica.example/Img/calefaccionoff.png"
                    Else
                        Return "http://domotica.example/Img/calefaccionon.png"
                    End If
                Case TiposCircuitos.Puerta
                    If Val = 250 Then
                        Return "http://domotica.example/Img/puertades.png"
                    ElseIf Val = 249 Then
                        Return "http://domotica.example/Img/puertaal.png"

                    ElseIf Val = 0 Then
                        Return "http://domotica.example/Img/puertaoff.png"
                    Else
                        Return "http://domotica.example/Img/puertaon.png"
                    End If
                ' Toldo has no 249 branch, so 249 gets the final image like any other nonzero
                ' value.
                Case TiposCircuitos.Toldo
                    If Val = 250 Then
                        Return "http://domotica.example/Img/toldodes.png"

                    ElseIf Val = 0 Then
                        Return "http://domotica.example/Img/toldooff.png"
                    Else
                        Return "http://domotica.example/Img/toldoon.png"
                    End If
                Case TiposCircuitos.Valvula
                    If Val = 250 Then
                        Return "http://domotica.example/Img/valvulades.png"
                    ElseIf Val = 249 Then
                        Return "http://domotica.example/Img/valvulaal.png"

                    ElseIf Val = 0 Then
                        Return "http://domotica.example/Img/valvulaoff.png"
                    Else
                        Return "http://domotica.example/Img/valvulaon.png"
                    End If
                Case TiposCircuitos.Ventilador
                    Return imgVentilador(Val)
                Case TiposCircuitos.Ventiladorx2
                    Return imgVentilador(Val)
                Case TiposCircuitos.Ventiladorx3
                    Return imgVentilador(Val)
                Case TiposCircuitos.Enchufe
                    If Val = 250 Then
                        Return "http://domotica.example/Img/enchufedes.png"
                    ElseIf Val = 249 Then
                        Return "http://domotica.example/Img/enchufeal.png"

                    ElseIf Val = 0 Then
                        Return "http://domotica.example/Img/enchufeoff.png"
                    Else
                        Return "http://domotica.example/Img/enchufeon.png"
                    End If
                ' The remaining types (Radiante, Piloto, Timer, Reserva, the SetPoint types,
                ' High_trigger, Low_trigger and SensorView) share one generic four-way image set.
                Case Else
                    If Val = 250 Then
                        Return "http://domotica.example/Img/des.png"
                    ElseIf Val = 249 Then
                        Return "http://domotica.example/Img/al.png"

                    ElseIf Val = 0 Then
                        Return "http://domotica.example/Img/off.png"
                    Else
                        Return "http://domotica.example/Img/on.png"
                    End If
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Applies ImgEstado(Val) to the current Valor.
    ''' </summary>
    Public ReadOnly Property ImgEstado() As String
        Get
            Return ImgEstado(Valor)
        End Get
    End Property

    ''' <summary>
    ''' Same 250/249/0/other split as the other helpers. Its last branch is the only helper result
    ''' that is a .gif.
    ''' </summary>
    Private Function imgVentilador(Value As Byte) As String
        If Value = 250 Then
            Return "http://domotica.example/Img/ventiladordes.png"
        ElseIf Value = 249 Then
            Return "http://domotica.example/Img/ventiladoral.png"

        ElseIf Value = 0 Then
            Return "http://domotica.example/Img/ventiladoroff.png"
        Else
            Return "http://domotica.example/Img/ventiladoron.gif"
        End If
    End Function

    ''' <summary>
    ''' Only two images: any byte above 100, which includes 249 and 250, picks the alternate one,
    ''' and 0 to 100 share the other.
    ''' </summary>
    Private Function imgPersiana(Value As Byte) As String

        If Value > 100 Then
            Return "http://domotica.example/Img/persianades.png"
        Else
            Return "http://domotica.example/Img/persiana.png"
        End If
    End Function

    Private Function ImgRiego(Value As Byte) As String
        If Value = 250 Then
            Return "http://domotica.example/Img/riegodes.png"

        ElseIf Value = 249 Then
            Return "http://domotica.example/Img/riegoal.png"


        ElseIf Value = 0 Then
            Return "http://domotica.example/Img/riegooff.png"
        Else
            Return "http://domotica.example/Img/riegoon.png"
        End If
    End Function
    ''' <summary>
    ''' Only 250 differs; 249 and 0 get the same image as any other value.
    ''' </summary>
    Private Function ImgTemperature(Value As Byte) As String


        If Value = 250 Then
            Return "http://domotica.example/Img/temperaturades.png"

        Else
            Return "http://domotica.example/Img/temperatura.png"
        End If
    End Function

    Private Function ImgAlumbrado(Value As Byte) As String

        If Value = 250 Then
            Return "http://domotica.example/Img/bombillades.png"

        ElseIf Value = 249 Then
            Return "http://domotica.example/Img/bombillaal.png"


        ElseIf Value = 0 Then
            Return "http://domotica.example/Img/bombillaoff.png"
        Else
            Return "http://domotica.example/Img/bombillaon.png"
        End If
    End Function

    ''' <summary>
    ''' The listed types report False; every other type, including Reserva, Riego, Frio and Enchufe,
    ''' reports True.
    ''' </summary>
    Public ReadOnly Property IsDigital As Boolean
        Get
            Select Case Tipo
                Case TiposCircuitos.Ado_3Etapas
                    Return False
                Case TiposCircuitos.RGB
                    Return False
                Case TiposCircuitos.Dimmer
                    Return False
                Case TiposCircuitos.Riego_Temporizado
                    Return False
                Case TiposCircuitos.Persiana
                    Return False
                Case TiposCircuitos.ConsignaTemp
                    Return False

                Case TiposCircuitos.Ventiladorx2
                    Return False
                Case TiposCircuitos.Ventiladorx3
                    Return False
                Case TiposCircuitos.Timer
                    Return False
                Case TiposCircuitos.HomeTemperature
                    Return False
                Case TiposCircuitos.TempNegative
                    Return False
                Case TiposCircuitos.SetPoint_100
                    Return False
                Case TiposCircuitos.SetPoint_200
                    Return False
                Case TiposCircuitos.SetPoint_2000
                    Return False
                Case TiposCircuitos.SetPoint_20000
                    Return False
                Case TiposCircuitos.SensorView
                    Return False
                Case TiposCircuitos.Toldo
                    Return False

                Case Else
                    Return True
            End Select
        End Get
    End Property

    ''' <summary>
    ''' NumeroCentral is a Byte but CentralNumber is a Short, so the value widens without loss.
    ''' </summary>
    Sub New(Name As String, type As TiposCircuitos, NumeroCentral As Byte, Number As Byte)
        Nombre = Name
        Tipo = type
        CentralNumber = NumeroCentral
        Index = Number
    End Sub


End Class
