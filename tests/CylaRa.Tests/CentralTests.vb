Imports System.Reflection

''' <summary>
''' Two central stand-ins (127.0.0.2 open, 127.0.0.3 secure) named in inst.xml, and Inst started
''' as IniCom starts it behind its licence check.
''' </summary>
Public Class CentralFixture
    Implements IDisposable

    Public ReadOnly Open As StandIn
    Public ReadOnly Secure As StandIn

    Public Sub New()
        ' The file order of the centrals sets their index: CentralTests takes Centrales(0) as Casa
        ' and Centrales(1) as Garaje. Circuit types 0, 7, 3 and 12 and sensor types 1, 2 and 3 are
        ' what AvailableTypesAndPublicIp expects back, in that order.
        WriteFile("C:\inetpub\wwwroot\App_Data\inst.xml",
            "<Instalacion><Central Nombre=""Casa"" IP=""127.0.0.2"" Puerto=""5000"" Key="""" Seguridad=""False"">" &
            "<Circuito Nombre=""Salon"" Tipo=""0""/><Circuito Nombre=""Persiana"" Tipo=""7""/><Circuito Nombre=""Dimmer"" Tipo=""3""/>" &
            "<Sensores Nombre=""Temp"" Tipo=""1""/><Sensores Nombre=""Hum"" Tipo=""2""/>" &
            "<Consigna Nombre=""Caldera"" Unidad=""ºC"" Max=""400"" Min=""0""/>" &
            "<Alarma Nombre=""Humo""/><Condicionado Nombre=""Riego""/><Condicionado Nombre=""Piscina""/>" &
            "<Escenas Nombre=""Noche""/><UserFuncions Nombre=""Salir""/><Comandos Nombre=""Abrir""/></Central>" &
            "<Central Nombre=""Garaje"" IP=""127.0.0.3"" Puerto=""5000"" Key=""ABCDEFGH"" Seguridad=""True"">" &
            "<Circuito Nombre=""Puerta"" Tipo=""12""/><Sensores Nombre=""Lux"" Tipo=""3""/></Central></Instalacion>")
        ' The first line is what AvailableTypesAndPublicIp expects from Inst.PublicIp. The second
        ' line is the account type that BehindLicence reads into EstadoCuenta, and LoadsInstXml
        ' expects 12.
        WriteFile("C:\Users\Public\Documents\log\info.dat", "203.0.113.7" & vbCrLf & "12" & vbCrLf)
        Open = New StandIn("Central.exe", "127.0.0.2 5000")
        Secure = New StandIn("Central.exe", "127.0.0.3 5000 ABCDEFGH")
        BehindLicence()
    End Sub

    ''' <summary>What IniCom runs after Licen: account type, inst.xml, the UDP socket, reader and poll.</summary>
    Public Shared Sub BehindLicence()
        Using sr As New StreamReader("C:\Users\Public\Documents\log\info.dat")
            ' Skips the first line (the address); only the second line goes to EstadoCuenta here.
            sr.ReadLine()
            Inst.EstadoCuenta = sr.ReadLine()
        End Using
        CallPrivate("cargarXml")
        ' Conectado is private and shared, so it is reached by reflection. The loop calls conectar
        ' until it returns true, so the constructor blocks for as long as conectar keeps failing.
        Dim conectado As FieldInfo = GetType(Inst).GetField("Conectado", BindingFlags.NonPublic Or BindingFlags.Static)
        While Not conectado.GetValue(Nothing)
            conectado.SetValue(Nothing, CallPrivate("conectar"))
        End While
        ' A background thread, so a reader still blocked on the socket does not keep the test
        ' process alive after the run.
        Dim reader As New Thread(AddressOf Inst.serverReadThread) With {.IsBackground = True}
        reader.Start()
        ' The poll timer starts last, after inst.xml is loaded and the reader is running to take
        ' the replies.
        CallPrivate("SetTimer")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Inst.Finalizar(False)
        Open.Dispose()
        Secure.Dispose()
    End Sub
End Class

Public Class CentralTests
    Implements IClassFixture(Of CentralFixture)

    Private ReadOnly F As CentralFixture
    Private ReadOnly Casa, Garaje As ClsCentral

    Public Sub New(fixture As CentralFixture)
        F = fixture
        ' These indexes follow the order of the Central elements in inst.xml.
        Casa = Inst.Centrales(0)
        Garaje = Inst.Centrales(1)
    End Sub

    <Fact>
    Public Sub LoadsInstXml()
        Assert.Equal({"Casa", "Garaje"}, Inst.Centrales.Select(Function(c) c.Nombre))
        Assert.Equal({"Salon", "Persiana", "Dimmer"}, Casa.Circuitos.Select(Function(c) c.Nombre))
        Assert.Equal(400, Casa.Consignas(0).Maximo)
        Assert.True(Garaje.ConexionSegura)
        Assert.False(Casa.ConexionSegura)
        Assert.Equal(12, Inst.EstadoCuenta)
    End Sub

    <Fact>
    Public Sub PollDecodesEveryReply()
        F.Open.Command("SENSOR 0 215")
        F.Open.Command("CIRCUIT 1 40")
        F.Open.Command("ALARM 0 4")
        F.Open.Command("COND 1 1")
        F.Open.Command("SETPOINT 0 300")
        F.Secure.Command("SENSOR 0 900")
        Assert.True(WaitFor(Function() Casa.Sensores(0).Val = 215 AndAlso Casa.Circuitos(1).Valor = 40 AndAlso
                                       Casa.Alarmas(0).Valor = 4 AndAlso Casa.Condicionados(1).Valor AndAlso
                                       Casa.Consignas(0).Valor = 300 AndAlso Garaje.Sensores(0).Val = 900, 30))
        ' The raw value 215 set above is read back as 21.5 for this type-1 sensor, i.e. divided by
        ' ten.
        Assert.Equal(21.5, Casa.Sensores(0).Valor)
        Assert.Equal("~/Img/alarmaon.gif", Casa.Alarmas(0).Imagen)
    End Sub

    <Fact>
    Public Sub SetCircuitOnOpenAndSecureCentrals()
        ' Dimmer (type 3) takes 60, shown as "60 %". The next call sets Garaje's only circuit over
        ' the secure connection.
        Inst.SetCircuit(60, 0, 2)
        Assert.Equal(60, Casa.Circuitos(2).Valor)
        Assert.Equal("60 %", Casa.Circuitos(2).ValueText)
        Inst.SetCircuit(1, 1, 0)
        Assert.Equal(1, Garaje.Circuitos(0).Valor)
        Assert.True(F.Secure.Saw("RX SVAL 1,2"))
        Assert.False(F.Secure.Saw("REJECTED", 0))
    End Sub

    <Fact>
    Public Sub SetConsignaCondicionadoAndAlarma()
        Inst.SetConsigna(266, 0, 0)
        Assert.Equal(266, Casa.Consignas(0).Valor)
        Assert.True(F.Open.Saw("RX WCOW 1,2,11"))
        Inst.EditCondicionado(True, 0, 0)
        Assert.True(Casa.Condicionados(0).Valor)
        Inst.EditAlarma(1, 0, 0)
        Assert.Equal(1, Casa.Alarmas(0).Valor)
        Assert.Equal("~/Img/alarmades.png", Casa.Alarmas(0).Imagen)
    End Sub

    <Fact>
    Public Sub WriteReadAndSelectScene()
        ' Thirty state bytes; only the first three map to Casa's three circuits. SetCircuit zeroes
        ' Salon before SelectScene, so the 1 read back afterwards comes from the scene.
        Dim states(29) As Byte
        states(0) = 1
        states(2) = 80
        Inst.WriteScene(0, 0, states)
        Dim back As Short() = Inst.ReadScene(0, 0)
        Assert.Equal({1S, 0S, 80S}, back.Take(3))
        Inst.SetCircuit(0, 0, 0)
        Inst.SelectScene(0, 0)
        Assert.Equal({1, 0, 80}, Casa.Circuitos.Select(Function(c) CInt(c.Valor)))
    End Sub

    <Fact>
    Public Sub SelectUserFunctionAndComando()
        Inst.SelectUserFunction(0, 0)
        Inst.SelectComando(0, 0)
        Assert.True(F.Open.Saw("RX DOCOMAN 1"))
        Assert.True(F.Open.Saw("RX COMANDO 1"))
    End Sub

    <Fact>
    Public Sub SincDataTimeThenReadDate()
        Assert.True(Inst.SincDataTime(0))
        Dim n As Date = Date.Now
        Dim text As String = Inst.ReadDate(0)
        Assert.Contains(n.ToString("dd/MM/yy"), text)
        Assert.Contains(n.ToString("HH:"), text)
        Dim names As String() = {"Domingo", "Lunes", "Martes", "Miercoles", "Jueves", "Viernes", "Sabado"}
        Assert.StartsWith(names(n.DayOfWeek), text)
    End Sub

    <Fact>
    Public Sub SchedulesRoundTripAndDelete()
        ' Writes 25 entries, i from 0 to 24. The last entry is built from (0, 0, 24, 41, 0) and
        ' reads back as "00:24", a Condicionado named Piscina. Entry 1, built from (0, 1, 1, 1,
        ' 1), names Persiana with "1 %".
        Dim table As New List(Of Horario)
        For i As Integer = 0 To 24
            table.Add(New Horario(0, CByte(i Mod 24), CByte(i), CByte(If(i = 24, 41, i Mod 3)), CByte(i Mod 2)))
        Next
        Assert.True(Inst.WriteHorarios(0, table, 3))
        Dim back As List(Of Horario) = Inst.ReadHorarios(0, 3)
        Assert.Equal(25, back.Count)
        Assert.Equal("00:24", back(24).TimeToString)
        Assert.Equal(Horario.Horarios_type.Condicionado, back(24).Tipo)
        Assert.Equal("Piscina", back(24).Device_Name)
        Assert.Equal("Persiana", back(1).Device_Name)
        Assert.Equal("http://domotica.example/Img/persiana.png", back(1).ImgEstado)
        Assert.Equal("1 %", back(1).ValorText)
        ' The table was written under 3, so 4 reads nothing, and DeleteHorario(0) also empties 3.
        Assert.Empty(Inst.ReadHorarios(0, 4))
        Assert.True(Inst.DeleteHorario(0))
        Assert.Empty(Inst.ReadHorarios(0, 3))
    End Sub

    <Fact>
    Public Sub TriggerEventsAndEnableFlagsRoundTrip()
        Dim events As New List(Of Horario) From {New Horario(0, 7, 30, 30, 1), New Horario(0, 22, 5, 2, 0)}
        Assert.True(Inst.WriteEventosHorarios(0, events))
        Assert.Equal({"07:30", "22:05"}, Inst.ReadEventosHorarios(0).Select(Function(h) h.TimeToString))
        ' Sixty flags with both ends set, so a round trip checks the first and the last position.
        Dim flags(59) As Boolean
        flags(0) = True
        flags(59) = True
        Assert.True(Inst.WriteEnableHor(0, flags))
        Assert.Equal(flags, Inst.ReadEnableHor(0))
    End Sub

    <Fact>
    Public Sub SpecialDaysRoundTripAndDelete()
        ' Written out of date order; ReadSpecialDay returns them sorted, and type 2 stays empty.
        Dim days As New List(Of Date) From {Date.Today.AddDays(40), Date.Today.AddDays(3)}
        Assert.True(Inst.WriteSpecialDay(0, days, 1))
        Assert.Equal(days.OrderBy(Function(d) d), Inst.ReadSpecialDay(0, 1))
        Assert.Empty(Inst.ReadSpecialDay(0, 2))
        Assert.True(Inst.DeleteSpecialDay(0))
        Assert.Empty(Inst.ReadSpecialDay(0, 1))
    End Sub

    <Fact>
    Public Sub AvailableTypesAndPublicIp()
        ' The types appear in inst.xml order across both centrals: Casa's 0, 7 and 3, then
        ' Garaje's 12.
        Assert.Equal({0, 7, 3, 12}, Inst.Circuitos_Disponibles.Select(Function(t) CInt(t)))
        Assert.Equal({1, 2, 3}, Inst.Sensores_Disponibles.Select(Function(t) CInt(t)))
        Assert.Equal("203.0.113.7", Inst.PublicIp)
    End Sub
End Class
