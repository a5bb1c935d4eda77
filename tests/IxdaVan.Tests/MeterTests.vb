''' <summary>
''' The meters on the serial line (the Modbus stand-in at /dev/ttyUSB0): an SDM120 as slave 1 and a
''' CIRCUTOR MINI as slave 2, polled by ComAnalizador as the fixture started it.
''' </summary>
Partial Public Class ServerTests
    <Fact>
    Public Sub MetersArePolledIntoAnalizadoresAndWrittenToTheirHistory()
        ' Each command sets a float at a register of slave 1. Registers 0, 6, 12, 18, 30 and 70
        ' come back as voltage, current, power, volt-amps, power factor and frequency.
        F.Meters.Command("FLOAT 1 0 230.5")
        F.Meters.Command("FLOAT 1 6 4.25")
        F.Meters.Command("FLOAT 1 12 950")
        F.Meters.Command("FLOAT 1 18 980")
        F.Meters.Command("FLOAT 1 30 0.97")
        F.Meters.Command("FLOAT 1 70 50")
        ' The longs from register 30 of slave 2 come back scaled: 2300 W and 120 and 15 as given,
        ' 95 and 92 divided by 100 into 0.95 and 0.92, and 500 divided by 10 into 50.
        F.Meters.Command("LONG 2 30 2300 120 15 95 92 500")
        ' The phase-0 block from register 0 gives 2300/10 = 230 V, 1000/1000 = 1 A, 230 W, 10
        ' reactive and 99/100 = 0.99. Registers 10 and 20 hold phases 1 and 2 in the same layout.
        F.Meters.Command("LONG 2 0 2300 1000 230 10 99")
        F.Meters.Command("LONG 2 10 2310 2000")
        F.Meters.Command("LONG 2 20 2290 3000")
        Dim sdm As Analizador = ComAnalizador.Analizadores(0)
        Dim mini As Analizador = ComAnalizador.Analizadores(1)
        Assert.True(WaitFor(Function() {sdm.VOLTAGE, sdm.CURRENT, sdm.POWER, sdm.VOLTAMPS, sdm.PFACTOR, sdm.FREQUENCY}.SequenceEqual({230.5F, 4.25F, 950.0F, 980.0F, 0.97F, 50.0F}), 20))
        ' Phase 2, written last, is waited on, and the other values are then checked without
        ' waiting.
        Assert.True(WaitFor(Function() mini.VOLT(2) = 229 AndAlso mini.AMP(2) = 3, 20))
        Assert.Equal({2300.0F, 120.0F, 15.0F, 0.95F, 0.92F, 50.0F}, {mini.POWER, mini.INDUCTIVA, mini.CAPACITIVA, mini.COSENO, mini.PFACTOR, mini.FREQUENCY})
        Assert.Equal({230.0F, 1.0F, 230.0F, 10.0F, 0.99F}, {mini.VOLT(0), mini.AMP(0), mini.PActiva(0), mini.PReactiva(0), mini.PF(0)})
        ' The totals follow from the three phases: current 1 + 2 + 3 = 6 A, voltage (230 + 231 +
        ' 229) / 3 = 230 V, and volt-amps 230 × 6 = 1380.
        Assert.True(WaitFor(Function() mini.CURRENT = 6 AndAlso mini.VOLTAGE = 230 AndAlso mini.VOLTAMPS = 1380))
        Assert.True(F.Frm.CreaHistoricoAnalizadores())
        ' The history file is named after today's short date, with "/" replaced by "-".
        Dim file As String = "C:\inetpub\wwwroot\historicos\Analizador" & Date.Today.ToShortDateString().Replace("/", "-") & ".xml"
        Dim meters = XDocument.Load(file).Root.Elements("Historico").Last().Elements("Analizador").ToList()
        ' The last Historico entry holds one Analizador element per meter; meter 0 writes no
        ' INDUCTIVA attribute, while meter 1 writes it along with AMP-T.
        Assert.Equal({"0", "950", Nothing}, {meters(0).@Tipo, meters(0).@POWER, meters(0).@INDUCTIVA})
        Assert.Equal({"1", "2300", "120", "3"}, {meters(1).@Tipo, meters(1).@POWER, meters(1).@INDUCTIVA, meters(1).Attribute("AMP-T").Value})
    End Sub

    <Fact>
    Public Sub LoadSheddingStartsAndEndsOnTheMarkedCentrals()
        ' 1500 W on slave 1 is above the limit of 1000 kept in Ana1.cfg, so shedding starts and
        ' DESON goes only to the marked central, Garaje.
        F.Meters.Command("FLOAT 1 12 1500")
        Assert.True(F.Garaje.Saw("RX DESON", 20))
        Assert.True(WaitFor(Function() F.Frm.TxtAlarmas.Text.Contains("Iniciado Delastre -Garaje")))
        F.Meters.Command("FLOAT 1 12 500")
        Assert.True(F.Garaje.Saw("RX DESOF", 20))
        Assert.True(WaitFor(Function() F.Frm.TxtCom.Text.Contains("Finalizado Delastre -Garaje")))
        ' Casa is not marked, so within 1 s it has seen no shedding frame of either kind.
        Assert.False(F.Casa.Saw("RX DES", 1))
    End Sub

    <Fact>
    Public Sub SheddingFiresOncePerCrossingOfTheHysteresisBand()
        Dim meter As New Analizador With {.PotMax = 1000, .Histeresis = 10}
        Dim events As New List(Of String)
        AddHandler meter.Deslatre_Start, Sub(ByRef a As Analizador) events.Add("start")
        AddHandler meter.Deslatre_End, Sub(ByRef a As Analizador) events.Add("end")
        ' 1100 starts shedding, and 1101 and 1500 add nothing while it runs. The drops inside the
        ' band end it once, and the final 1101, a new crossing, starts it again.
        For Each watts As Single In {1100, 1101, 1500, 950, 900, 899, 700, 1101}
            meter.POWER = watts
        Next
        Assert.Equal({"start", "end", "start"}, events)
    End Sub

    ''' <summary>Energia, as Form1_Load fills it after the licence, holds one item per meter; the second opens the CIRCUTOR.</summary>
    <Fact>
    Public Sub EnergiaMenuListsEachMeter()
        F.Meters.Command("LONG 2 30 2300 120 15 95 92 500")
        Assert.Equal({"Analizador 0", "Analizador 1"}, F.Frm.MnuEnergia.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
        F.Frm.MnuEnergia.DropDownItems(1).PerformClick()
        ' Single requires exactly one FrmAnalizado open, so each test closes its screen before it
        ' ends.
        Dim screen As FrmAnalizado = Application.OpenForms.OfType(Of FrmAnalizado)().Single()
        Assert.Equal({"5000", "1"}, {screen.TxtPotencia.Text, CStr(screen.CmbModelo.SelectedIndex)})
        Assert.True(WaitFor(Function() screen.LblPower.Text = "2300 W", 20))
        screen.Close()
    End Sub

    ''' <summary>The Energia item "Analizador 0" opens meter 1.</summary>
    <Fact>
    Public Sub EnergiaScreenShowsTheMeterAndSavesItsSettings()
        F.Meters.Command("FLOAT 1 12 950")
        F.Frm.MnuEnergia.DropDownItems(0).PerformClick()
        Dim refused As FrmAnalizado = Application.OpenForms.OfType(Of FrmAnalizado)().Single()
        refused.CmbModelo.SelectedIndex = -1 ' no model: the save is refused, the file kept whole
        ' While the OK click runs, any other dialog that opens is closed; its title is recorded in
        ' seen.
        Dim seen As List(Of String) = WithDialogs(Sub(d) If TypeOf d IsNot FrmAnalizado Then d.Close(), Sub() refused.OK_Button.PerformClick())
        Assert.Contains(seen, Function(s) s.EndsWith(":Error"))
        ' Ana1.cfg keeps its four lines: limit 1000, hysteresis 10 and the two lines after them.
        Assert.Equal({"1000", "10", "01", "0"}, File.ReadAllLines(Log & "Ana1.cfg"))
        F.Frm.MnuEnergia.DropDownItems(0).PerformClick()
        Dim screen As FrmAnalizado = Application.OpenForms.OfType(Of FrmAnalizado)().Single()
        Assert.True(WaitFor(Function() screen.LblPower.Text = "950 W", 20))
        Assert.Equal("OK", screen.LblEst1.Text)
        Assert.Equal({False, True}, Enumerable.Range(0, 2).Select(Function(i) screen.ChkList.GetItemChecked(i)))
        screen.NumHisteresis.Value = 20
        screen.OK_Button.PerformClick()
        ' Only the hysteresis line changes, and the new value also reaches the live meter,
        ' Analizadores(0).
        Assert.Equal({"1000", "20", "01", "0"}, File.ReadAllLines(Log & "Ana1.cfg"))
        Assert.Equal(20, ComAnalizador.Analizadores(0).Histeresis)
    End Sub

    ''' <summary>The Modbus CRC of both modules: 01 03 00 00 00 01 goes out with 84 0A.</summary>
    <Fact>
    Public Sub ModbusCrcIsSentLowByteFirst()
        Dim crc As Reflection.MethodInfo = GetType(Analizador).Assembly.GetType("IxdaVan.ComAnalizador").GetMethod("CRC", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The returned integer &HA84 holds &H84 in its low byte, the byte sent first.
        Assert.Equal(&HA84, crc.Invoke(Nothing, {New Byte() {1, 3, 0, 0, 0, 1}, 6}))
    End Sub
End Class
