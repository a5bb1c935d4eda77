''' <summary>
''' Checks two areas of the program through their public calls. The user tests save users to
''' kst.dat, read them back through UserExist and GetUser, see how the account state caps how many
''' load, and round-trip Enc and Des. The frame tests hand ClsCentral.UdpDataIn an ASCII prefix
''' followed by raw bytes and check which element list takes the bytes and how they are converted:
''' the offset dropped, bytes wrapped, values limited by Maximo. They also check when CompletarTrama
''' appends the key, and how ClsHorarios orders entries and Horario picks its type. Each test builds
''' its own central or list, but the user tests share Inst's user list and the same file.
''' </summary>
Public Class UsersTests
    ''' <summary>
    ''' Only rights 1 and 99 and two of the flags are set, so the loaded users can be checked for
    ''' fields set and for fields left unset, such as AdminUsers and Permisos(2).
    ''' </summary>
    Private Shared Function NewUser(name As String, key As String) As ClsUser
        Dim u As New ClsUser With {.Nombre = name, .key = key, .Circuitos = True, .Pantalla10 = True}
        u.Permisos(1) = True
        u.Permisos(99) = True
        Return u
    End Function

    <Fact>
    Public Sub SavedUsersLoadBackEncryptedWithTheirRights()
        ' kst.dat is emptied so that the loaded list holds only what GuardarUsuarios writes here.
        WriteFile("C:\Users\Public\Documents\log\kst.dat", "")
        Inst.EstadoCuenta = 13
        Inst.Usuarios.Clear()
        Inst.Usuarios.Add(NewUser("ana", "uno"))
        Inst.Usuarios.Add(NewUser("luis", "dos"))
        Assert.True(Inst.GuardarUsuarios())
        ' The plain name must not appear anywhere in the saved file.
        Assert.DoesNotContain("ana", File.ReadAllText("C:\Users\Public\Documents\log\kst.dat"))
        ' The list is emptied, so the lookups below can only succeed by reading the file back.
        Inst.Usuarios.Clear()
        Dim found As ClsUser = Nothing
        Assert.True(Inst.UserExist("luis", "dos", found))
        Assert.True(found.Circuitos AndAlso found.Pantalla10 AndAlso found.Permisos(1) AndAlso found.Permisos(99))
        Assert.False(found.AdminUsers OrElse found.Permisos(2))
        ' A right name with the wrong key is rejected, and Nothing is accepted for the output
        ' user.
        Assert.False(Inst.UserExist("luis", "uno", Nothing))
        Assert.Equal("ana", Inst.GetUser("ana", "uno").Nombre)
        ' With the wrong key, GetUser returns a user object whose Nombre is Nothing, not Nothing
        ' itself.
        Assert.Null(Inst.GetUser("ana", "dos").Nombre)
    End Sub

    ''' <summary>
    ''' Seven users are saved, and the account state set before the load decides how many come back:
    ''' 11 loads 1, 12 loads 5, and -1 loads all 7.
    ''' </summary>
    <Theory>
    <InlineData(11, 1)>
    <InlineData(12, 5)>
    <InlineData(-1, 7)>
    Public Sub AccountTypeLimitsTheUsersLoaded(cuenta As Integer, expected As Integer)
        Inst.Usuarios.Clear()
        For i As Integer = 1 To 7
            Inst.Usuarios.Add(NewUser("u" & i, "k"))
        Next
        Inst.GuardarUsuarios()
        Inst.EstadoCuenta = cuenta
        Inst.CargarUsuarios()
        Assert.Equal(expected, Inst.Usuarios.Count)
    End Sub

    <Fact>
    Public Sub EncAndDesRoundTrip()
        Dim secret As String = Inst.Enc("clave 123")
        Assert.NotEqual("clave 123", secret)
        Assert.Equal("clave 123", Inst.Des(secret))
        ' Input that is not base64 gives an empty string back.
        Assert.Equal("", Inst.Des("no es base64"))
    End Sub
End Class

Public Class FrameRulesTests
    Private Shared Function Frame(prefix As String, ParamArray values As Byte()) As Byte()
        Return Encoding.ASCII.GetBytes(prefix).Concat(values).ToArray()
    End Function

    Private Shared Function NewCentral() As ClsCentral
        ' Two of each element, indexes 0 and 1, so a third byte in a frame has no element to land
        ' in.
        Dim c As New ClsCentral("C", "127.0.0.2", 5000, "", False, 0)
        For i As Byte = 0 To 1
            c.Circuitos.Add(New ClsCircuito("c", 0, 0, i))
            c.Sensores.Add(New ClsSensor("s", ClsSensor.Tipos.Sensor_Temperature, 0, i))
            c.Consignas.Add(New ClsConsigna("k", 0, i))
            c.Alarmas.Add(New ClsAlarma("a", 0, i))
            c.Condicionados.Add(New ClsCondicionado("d", 0, i))
        Next
        Return c
    End Function

    <Fact>
    Public Sub CircuitBytesDropTheOffsetAndWrap()
        Dim c As ClsCentral = NewCentral()
        ' Each circuit byte has 1 taken off, wrapping at zero: 1 gives 0, 0 gives 255, and the
        ' third byte, 9, is dropped. In the EVAL frame, 6 gives 5.
        c.UdpDataIn(Frame("VVAL", 1, 0, 9))
        Assert.Equal({0, 255}, c.Circuitos.Select(Function(x) CInt(x.Valor)))
        c.UdpDataIn(Frame("EVAL", 6))
        Assert.Equal(5, c.Circuitos(0).Valor)
    End Sub

    <Fact>
    Public Sub TwoByteValuesAreLowThenHighWith255Kept()
        Dim c As ClsCentral = NewCentral()
        ' Each value is a low byte then a high byte, each less 1 unless it is 255: (11, 2) gives
        ' 10 + 1 × 256 = 266, and (255, 1) gives 255 + 0 × 256 = 255.
        c.UdpDataIn(Frame("SEPOI", 11, 2, 255, 1))
        Assert.Equal({266, 255}, c.Consignas.Select(Function(x) x.Valor))
        ' (216, 1) gives 215, while (255, 255) keeps both bytes as 0xFFFF and reads as the signed
        ' value -1, shown in tenths as -0.1.
        c.UdpDataIn(Frame("VESC", 216, 1, 255, 255))
        Assert.Equal({215, -1}, c.Sensores.Select(Function(x) x.Val))
        Assert.Equal(-0.1, c.Sensores(1).Valor)
        c.Consignas(0).Maximo = 100
        ' (201, 1) gives 200, which is above the new Maximo of 100, so the first consigna keeps
        ' 266.
        c.UdpDataIn(Frame("SEPOI", 201, 1))
        Assert.Equal(266, c.Consignas(0).Valor)
    End Sub

    <Fact>
    Public Sub AlarmAndConditionedBytes()
        Dim c As ClsCentral = NewCentral()
        ' Byte 3 reads as alarm value 3 and byte 5 as 1; in ENCON, 2 reads as True and 1 as False.
        c.UdpDataIn(Frame("ESAL", 3, 5))
        Assert.Equal({3, 1}, c.Alarmas.Select(Function(x) CInt(x.Valor)))
        c.UdpDataIn(Frame("ENCON", 2, 1))
        Assert.Equal({True, False}, c.Condicionados.Select(Function(x) x.Valor))
        ' A frame with an unknown prefix changes no element.
        c.UdpDataIn(Frame("XXXX", 9, 9))
        Assert.Equal(3, c.Alarmas(0).Valor)
    End Sub

    <Fact>
    Public Sub CompletarTramaAppendsTheKeyOnlyWhenSecure()
        ' An 8-character key with security on is appended after both string and byte frames.
        Dim secure As New ClsCentral("S", "127.0.0.3", 5000, "ABCDEFGH", True, 0)
        Assert.Equal(Frame("VACTABCDEFGH"), secure.CompletarTrama("VACT"))
        Assert.Equal(Frame("SVAL", 1, 2).Concat(Frame("ABCDEFGH")), secure.CompletarTrama(Frame("SVAL", 1, 2)))
        ' With only 3 characters, the key leaves the connection not secure even though True was
        ' passed, and nothing is appended.
        Dim shortKey As New ClsCentral("S", "127.0.0.3", 5000, "ABC", True, 0)
        Assert.False(shortKey.ConexionSegura)
        Assert.Equal(Frame("VACT"), shortKey.CompletarTrama("VACT"))
        Dim notSecure As New ClsCentral("S", "127.0.0.3", 5000, "ABCDEFGH", False, 0)
        Assert.Equal(Frame("SVAL", 1), notSecure.CompletarTrama(Frame("SVAL", 1)))
    End Sub

    <Fact>
    Public Sub HorariosSortByTimeWithEqualTimesFirst()
        Dim list As New ClsHorarios
        list.Add(New Horario(0, 9, 0, 1))
        list.Add(New Horario(0, 7, 5, 2))
        list.Add(New Horario(0, 9, 0, 3))
        ' Entries are ordered by time: 7:05 comes before 9:00, and of the two 9:00 entries, number
        ' 3, added last, comes before number 1.
        Assert.Equal({2, 3, 1}, list.Horarios.Select(Function(h) CInt(h.DeviceNumber)))
        Assert.Equal({Horario.Horarios_type.Circuito, Horario.Horarios_type.Escena, Horario.Horarios_type.Condicionado, Horario.Horarios_type.FuncionEspecial},
                     {29, 30, 40, 50}.Select(Function(n) New Horario(0, 0, 0, CByte(n)).Tipo).ToArray())
        Assert.Equal(3, New Horario(0, 0, 0, 43).Device_Index)
    End Sub
End Class
