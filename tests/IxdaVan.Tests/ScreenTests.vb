Imports Xunit.Abstractions
Imports Xunit.Sdk

''' <summary>
''' Runs the tests that close a main window (and with it the servers the program's modules share)
''' after all the others of its class: the fixture's window, then the start refused by the licence.
''' </summary>
Public Class ClosingLast
    Implements ITestCaseOrderer

    ''' <summary>
    ''' Array.IndexOf gives -1 to every test not in last, so those run first, ordered by name; the
    ''' two closing tests follow in their order in last. Ordering by name puts MetersArePolled
    ''' before ModbusScreenSavesThePortSettings.
    ''' </summary>
    Public Function OrderTestCases(Of T As ITestCase)(testCases As IEnumerable(Of T)) As IEnumerable(Of T) Implements ITestCaseOrderer.OrderTestCases
        Dim last As String() = {NameOf(ServerTests.ClosingTheWindowStopsTheServers), NameOf(ServerTests.LicenceIsAskedThreeTimesThenRefused)}
        Return testCases.OrderBy(Function(c) Array.IndexOf(last, c.TestMethod.Method.Name)).ThenBy(Function(c) c.TestMethod.Method.Name)
    End Function
End Class

''' <summary>The screens, each opened from its menu path as a user does.</summary>
Partial Public Class ServerTests
    Private Shared Sub LogIn(f As Form, user As String, pass As String)
        ' Fills the login dialog and clicks OK; the result is read afterwards through Loged.
        Dim login As LoginForm1 = CType(f, LoginForm1)
        login.UsernameTextBox.Text = user
        login.PasswordTextBox.Text = pass
        login.OK.PerformClick()
    End Sub

    Private Function Loged() As Boolean
        ' Reads the main form's private Loged member, which the login and logout menu items set.
        Return GetPrivate(F.Frm, "Loged")
    End Function

    ''' <summary>
    ''' Today's date and the current hour make the reader pick these periods. The extra
    ''' precipitation at period 99 still counts toward the total, giving 3 + 2 = 5.
    ''' </summary>
    Private Shared Function AemetXml() As String
        Dim h As String = Date.Now.Hour.ToString("00")
        ' indented as the service sends it: the reader steps over the white space after each value
        Return String.Join(vbLf & "  ", {"<root><prediccion><dia fecha=""" & Date.Today.ToString("yyyy-MM-dd") & """ orto=""08:31"" ocaso=""17:52"">",
            "<precipitacion periodo=""" & h & """>3</precipitacion>", "<precipitacion periodo=""99"">2</precipitacion>",
            "<temperatura periodo=""" & h & """>12</temperatura>", "<humedad_relativa periodo=""" & h & """>81</humedad_relativa>",
            "<viento periodo=""" & h & """>", "<direccion>SO</direccion>", "<velocidad>15</velocidad>", "</viento>", "</dia></prediccion></root>"})
    End Function

    <Fact>
    Public Sub LogInLogOutAndEditTheUser()
        ' The test starts logged out whatever the earlier tests left.
        F.Frm.CerrarSesionToolStripMenuItem.PerformClick()
        ' A wrong password leaves the session logged out.
        WithDialogs(Sub(d) LogIn(d, "admin", "mala"), Sub() F.Frm.LogToolStripMenuItem.PerformClick())
        Assert.False(Loged())
        WithDialogs(Sub(d) LogIn(d, "admin", "admin"), Sub() F.Frm.LogToolStripMenuItem.PerformClick())
        Assert.True(Loged())
        F.Frm.CerrarSesionToolStripMenuItem.PerformClick()
        Assert.False(Loged())
        ' Configurar first asks for a login; the user account logs in, and the edit dialog then
        ' changes its name and key.
        Dim seen As List(Of String) = WithDialogs(
            Sub(d)
                If TypeOf d Is LoginForm1 Then
                    LogIn(d, "usuario", "usuario")
                Else
                    CType(d, FrmUserEdit).TxtName.Text = "maria"
                    CType(d, FrmUserEdit).TxtKey.Text = "clave"
                    CType(d, FrmUserEdit).OK_Button.PerformClick()
                End If
            End Sub, Sub() F.Frm.ConfigurarToolStripMenuItem.PerformClick())
        Assert.Contains(seen, Function(s) s.StartsWith("FrmUserEdit"))
        F.Frm.CerrarSesionToolStripMenuItem.PerformClick()
        ' After the edit, the old name and key no longer log in, but the new ones do.
        WithDialogs(Sub(d) LogIn(d, "usuario", "usuario"), Sub() F.Frm.LogToolStripMenuItem.PerformClick())
        Assert.False(Loged())
        WithDialogs(Sub(d) LogIn(d, "maria", "clave"), Sub() F.Frm.LogToolStripMenuItem.PerformClick())
        Assert.True(Loged())
        ' The test ends logged in as admin.
        WithDialogs(Sub(d) LogIn(d, "admin", "admin"), Sub() F.Frm.LogToolStripMenuItem.PerformClick())
    End Sub

    ''' <summary>Settings are edited disconnected, so this runs after the meter tests (by name).</summary>
    <Fact>
    Public Sub ModbusScreenSavesThePortSettings()
        ' The current settings file is kept so it can be written back after both passes.
        Dim original As String = File.ReadAllText(Log & "ConfigConModBus.cfg")
        File.Delete(Log & "ConfigConModBus.cfg") ' the first opening makes the file, the second reads it back
        Dim saved As New List(Of String)
        For Each first As Boolean In {True, False}
            WithDialogs(Sub(d)
                            If TypeOf d Is LoginForm1 Then LogIn(d, "admin", "admin") : Return
                            Dim m As FrmComAnalizador = CType(d, FrmComAnalizador)
                            ' The port is disconnected first so that its settings can be edited.
                            If m.CmdEnaCom.Text = "DESCONECTAR" Then m.CmdEnaCom.PerformClick()
                            ' The first pass sets and saves values. The second pass only saves
                            ' what the screen read back from the file, so equal lines show that
                            ' the settings round-trip.
                            If first Then
                                m.NumDevice.Value = 3
                                m.DrpCom.SelectedItem = "/dev/ttyUSB0"
                                m.DrpVelocidad.SelectedItem = "19200"
                                m.DrpParidad.SelectedItem = "Even"
                                m.DrpNBit.SelectedItem = "8"
                                m.DrpBitStop.SelectedItem = "2"
                            End If
                            m.CmdGuardar.PerformClick()
                        End Sub, Sub() F.Frm.ModbusToolStripMenuItem.PerformClick())
            saved.Add(String.Join(",", File.ReadAllLines(Log & "ConfigConModBus.cfg")))
        Next
        File.WriteAllText(Log & "ConfigConModBus.cfg", original)
        ' The screen was left disconnected, so communication stays off after the test.
        Assert.False(ComAnalizador.ComunicaionOK)
        Assert.Equal({"3,/dev/ttyUSB0,19200,Even,8,2", "3,/dev/ttyUSB0,19200,Even,8,2"}, saved)
    End Sub

    <Fact>
    Public Sub PushScreenSavesDevicesAndSendsATestPush()
        Dim before As Integer = F.Outbox().Length
        Dim seen As List(Of String) = WithDialogs(Sub(d)
                                                      If TypeOf d Is LoginForm1 Then LogIn(d, "admin", "admin") : Return
                                                      ' Dialogs other than the push screen, such as
                                                      ' message boxes from the test push, are closed.
                                                      If TypeOf d IsNot FrmPush Then d.Close() : Return
                                                      Dim p As FrmPush = CType(d, FrmPush)
                                                      p.TextBox3.Text = "token-nuevo-000003"
                                                      p.CmdSave.PerformClick()
                                                      p.Button3.PerformClick()
                                                      p.Close()
                                                  End Sub, Sub() F.Frm.PushToolStripMenuItem.PerformClick())
        ' The saved list holds the two tokens already in Push.txt and the new one.
        Assert.Equal({"token-movil-0001", "token-tablet-0002", "token-nuevo-000003"}, File.ReadAllLines(Log & "Push.txt"))
        Assert.Equal(3, ComFirebase.AndroidDv.Count)
        ' The test push goes once to each of the three devices; seen is shown if the count is not
        ' reached.
        Assert.True(WaitFor(Function() F.Outbox().Count(Function(m) m.Contains("title=Probando probando!!! ;-)")) = 3), String.Join(" ", seen))
    End Sub

    <Fact>
    Public Sub MeteoScreenPreviewsSavesAndSends()
        ' The relative name lands in the tests' working folder.
        WriteFile("aemet_madrid.xml", AemetXml())
        Dim labels As String = ""
        WithDialogs(Sub(d)
                        If TypeOf d Is LoginForm1 Then LogIn(d, "admin", "admin") : Return
                        Dim m As FrmMeteo = CType(d, FrmMeteo)
                        m.TxtFile.Text = "aemet_madrid.xml"
                        m.CmdUpdate.PerformClick()
                        labels = m.Lbltemperatura.Text & "|" & m.LblDirecionViento.Text & "|" & m.LblPrecipitacionTotal.Text
                        m.CmdEnviarDatos.PerformClick()
                        m.CmdGuardar.PerformClick()
                    End Sub, Sub() F.Frm.MnuMeteo.PerformClick())
        Assert.Equal("Temperatura 12|Direccion Viento SO|Total de LLuvia 5", labels)
        ' Both centrals get the same frame: sunset 17:52, sunrise 8:31, humidity 81, the wind
        ' direction code 6 and speed 15, the hour's rain 3 times ten as 30, the total 5, and the
        ' temperature 12.
        Assert.True(F.Casa.Saw("RX METEO 17,52,8,31,81,6,15,30,5,12"))
        Assert.True(F.Garaje.Saw("RX METEO 17,52,8,31,81,6,15,30,5,12"))
        Assert.Equal("aemet_madrid.xml", File.ReadAllLines(Log & "AppData.cfg")(0))
    End Sub

    <Fact>
    Public Sub MeteoredFileIsReadForTheCurrentHour()
        ' The reader takes the entry labelled with the next hour as the current one. other keeps
        ' the second entry from having the same label at 2 a.m., when hour is 03:00.
        Dim hour As String = (Date.Now.Hour + 1).ToString("00") & ":00"
        Dim other As String = If(Date.Now.Hour = 2, "05:00", "03:00")
        WriteFile("meteored_madrid.xml", "<report><location><day value=""" & Date.Today.ToString("yyyyMMdd") & """><sun in=""08:20"" out=""18:05""/>" &
            "<hour value=""" & other & """><temp value=""4""/><rain value=""2""/></hour>" &
            "<hour value=""" & hour & """><temp value=""-3""/><wind value=""300"" dir=""NW""/><rain value=""1""/><humidity value=""90""/><snowline value=""1200""/></hour>" &
            "</day></location></report>")
        Meteo.FileMeteo = "meteored_madrid.xml"
        Meteo.GetMeteo()
        Assert.Equal({"08:20", "18:05", "-3", "NW", "300", "1", "90", "1200"},
                     {Meteo.orto, Meteo.ocaso, Meteo.temperatura, Meteo.VientoDir, Meteo.WindSpeed, Meteo.precipitacion, Meteo.humedad_relativa, Meteo.nieve})
        ' The total adds the rain of every hour of the day: 2 + 1 = 3.
        Assert.Equal(3.0, Meteo.PrecipitacionTotal)
    End Sub

    <Fact>
    Public Sub MeteoFrameEncodesWindDirectionAndRain()
        Dim cases As New List(Of Tuple(Of String, String, String, Double, String)) From {
            Tuple.Create("SW", "0,5", "300", 300.0, "6,255,5,255"),
            Tuple.Create("NO", "30", "20", 2.0, "8,20,255,2"),
            Tuple.Create("calma", "0", "0", 0.0, "1,0,0,0")}
        ' These fields are fixed, so only the wind, rain and total vary from case to case.
        Meteo.orto = "08:00"
        Meteo.ocaso = "18:30"
        Meteo.humedad_relativa = "50"
        Meteo.temperatura = "-3"
        For Each c In cases
            Meteo.VientoDir = c.Item1
            Meteo.precipitacion = c.Item2
            Meteo.WindSpeed = c.Item3
            Meteo.PrecipitacionTotal = c.Item4
            F.Frm.SendMeteo()
            ' Values above 255 are sent as 255: speed 300, total 300, and rain "30" times ten.
            ' "0,5" gives 5. The temperature -3 goes as the byte 253.
            Assert.True(F.Casa.Saw("RX METEO 18,30,8,0,50," & c.Item5 & ",253"), c.Item1)
        Next
    End Sub

    <Fact>
    Public Sub CentralsScreenListsAddsAndLoadsFromInstXml()
        ' Rows counted: 2 rows at first, 3 after New, and Centrales already holding 3; CmdInst
        ' then reloads Inst.xml, which drops the unsaved Piscina.
        Dim rows As New List(Of Integer)
        WithDialogs(Sub(d)
                        If TypeOf d Is LoginForm1 Then
                            LogIn(d, "admin", "admin")
                        ElseIf TypeOf d Is FrmCentral Then
                            Dim c As FrmCentral = CType(d, FrmCentral)
                            c.TxtNombre.Text = "Piscina"
                            c.TxtIp.Text = "127.0.0.6"
                            c.OK_Button.PerformClick()
                        ElseIf TypeOf d Is FrmCentrales Then
                            Dim list As FrmCentrales = CType(d, FrmCentrales)
                            rows.Add(list.Panel.Controls.Count)
                            list.CmdNew.PerformClick()
                            rows.Add(list.Panel.Controls.Count)
                            rows.Add(F.Frm.Centrales.Count)
                            list.CmdInst.PerformClick()
                        Else
                            d.Close()
                        End If
                    End Sub, Sub() F.Frm.MnuCentrales.PerformClick())
        Assert.Equal({2, 3, 3}, rows)
        Assert.Equal({"Casa", "Garaje"}, F.Frm.Centrales.Select(Function(c) c.Name))
        Assert.Equal({"127.0.0.4", "127.0.0.5"}, F.Frm.IpDir)
    End Sub

    ''' <summary>New and Borrar, then Aceptar: Inst.xml holds the new list, the kept central's element untouched.</summary>
    <Fact>
    Public Sub CentralsScreenSavesToInstXml()
        ' Inst.xml is written back and reloaded in the Finally block, so later tests see the
        ' original two centrals.
        Dim original As String = File.ReadAllText(AppData & "Inst.xml")
        Using piscina As New StandIn("Central.exe", "127.0.0.6 5000")
            Try
                WithDialogs(Sub(d)
                                If TypeOf d Is LoginForm1 Then
                                    LogIn(d, "admin", "admin")
                                ElseIf TypeOf d Is FrmCentral Then
                                    CType(d, FrmCentral).TxtNombre.Text = "Piscina"
                                    CType(d, FrmCentral).TxtIp.Text = "127.0.0.6"
                                    CType(d, FrmCentral).OK_Button.PerformClick()
                                ElseIf TypeOf d Is FrmCentrales Then
                                    Dim list As FrmCentrales = CType(d, FrmCentrales)
                                    list.CmdNew.PerformClick()
                                    ' Row 1 is Garaje, the second central of Inst.xml, so the
                                    ' saved list becomes Casa then Piscina.
                                    CType(list.Panel.Controls(1), CtrCentral).CmdDelete.PerformClick()
                                    list.OK_Button.PerformClick()
                                End If
                            End Sub, Sub() F.Frm.MnuCentrales.PerformClick())
                Dim saved As XElement() = XDocument.Load(AppData & "Inst.xml").Root.Elements("Central").ToArray()
                Assert.Equal(2, saved.Length)
                ' The kept central's element must be written back identical, attributes and
                ' children included.
                Assert.True(XNode.DeepEquals(XDocument.Parse(original).Root.Element("Central"), saved(0)))
                Assert.Equal({"Piscina", "127.0.0.6", "5000", "", "False", "1"}, {"Nombre", "IP", "Puerto", "Key", "Seguridad", "grupo"}.Select(Function(a) saved(1).Attribute(a).Value))
                piscina.Command("ALARMA 1")
                ' The AlmOk answer to its alarm shows that the server is already talking to the
                ' added central.
                Assert.True(piscina.Saw("RX AlmOk 1"))
                F.Frm.cargarXml()
                Assert.Equal({"Casa", "Piscina"}, F.Frm.Centrales.Select(Function(c) c.Name))
            Finally
                WriteFile(AppData & "Inst.xml", original)
                F.Frm.cargarXml()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxOpens()
        ' Every dialog that opens is closed; seen keeps each one's type and title.
        Dim seen As List(Of String) = WithDialogs(Sub(d) d.Close(), Sub() F.Frm.mnuAcercaDe.PerformClick())
        Assert.Contains("FrmAboutvb:Acerca de GaldaRo Server", seen)
    End Sub

    ''' <summary>
    ''' The start, as the program runs it: processor id, licence dialog, the refusal, and the close
    ''' that ends the message loop after one StopServer (its waits take 8 s).
    ''' </summary>
    <Fact>
    Public Sub LicenceIsAskedThreeTimesThenRefused()
        Dim frm As Form1 = Nothing
        ' The form gets its own thread and message loop, as at program start; as a background
        ' thread it does not keep the test process alive.
        Dim start As New Thread(Sub()
                                    frm = New Form1()
                                    Application.Run(frm)
                                End Sub) With {.IsBackground = True}
        Dim refused As Date
        ' The licence dialog is answered each time it opens, and any other dialog, the refusal
        ' among them, is timed and closed.
        Dim seen As List(Of String) = WithDialogs(
            Sub(f)
                If TypeOf f Is FrmLicencia Then
                    CType(f, FrmLicencia).TxtMail.Text = "cliente@example.com"
                    CType(f, FrmLicencia).TxtPass.Text = "secreto"
                    CType(f, FrmLicencia).OK_Button.PerformClick()
                Else
                    refused = Date.Now
                    f.Close()
                End If
            End Sub,
            Sub()
                start.Start()
                ' The form's thread ends when its message loop ends, after the refusal and the
                ' close.
                WaitFor(Function() Not start.IsAlive, 60)
            End Sub)
        ' Between the refusal and the end of the thread lie the 8 s of waits in StopServer, so 7
        ' to 15 s is expected.
        Assert.InRange((Date.Now - refused).TotalSeconds, 7, 15)
        Assert.Equal(3, seen.Where(Function(s) s.StartsWith("FrmLicencia")).Count())
        Assert.Contains(seen, Function(s) s.EndsWith(":Error"))
        ' Each answered dialog makes one call to the licence service, three in all.
        Dim calls As String() = F.Licence.Lines.Where(Function(l) l.StartsWith("CALL UpdateUserIp mail=cliente@example.com")).ToArray()
        Assert.Equal(3, calls.Length)
        Assert.Matches("mail=cliente@example.com key=secreto mac=[0-9A-F]{16}", calls(0))
        Assert.False(File.Exists("C:\Users\Public\Documents\cav.key"))
        Assert.True(frm.IsDisposed)
    End Sub

    <Fact>
    Public Sub ClosingTheWindowStopsTheServers()
        ' Reading Handle makes sure the window exists, so that BeginInvoke has a window to post
        ' the close to.
        Dim windowHandle As IntPtr = F.Frm.Handle ' the window, as shown on screen, takes the close
        F.Frm.BeginInvoke(Sub() F.Frm.Close())
        ' The test thread pumps messages until the close handler calls Application.Exit.
        Application.Run() ' ends with the Application.Exit of Form1_FormClosing
        Assert.False(MQTT.Conectado)
        Assert.True(WaitFor(Function() Not F.Subscriber.IsConnected))
        ' Binding port 21099 succeeds only once the servers have released it, so the Using block
        ' just opens the socket and releases it again.
        Using again As New Net.Sockets.UdpClient(21099)
        End Using
    End Sub
End Class
