Imports System.Reflection

''' <summary>
''' InstAirZone against the Modbus stand-in at /dev/ttyUSB1 (an AirZone controller as slave 1),
''' started from its config file as IniCom starts it behind the licence.
''' </summary>
Public Class AirZoneTests
    <Fact>
    Public Sub AirZoneStartsPollsWritesReadsAndStops()
        File.Delete(Path.Combine(Folder, "C:\Users\Public\Documents\log\ConfigConAzone.cfg"))
        InstAirZone.Inicio()
        Assert.False(InstAirZone.ComunicaionOK)
        WriteFile("C:\Users\Public\Documents\log\ConfigConAzone.cfg", String.Join(vbCrLf, {"1", "/dev/ttyUSB1", "9600", "None", "8", "1"}))
        Using controller As New StandIn("Serial.exe", "/dev/ttyUSB1 1")
            controller.Command("REG 1 0 7")
            controller.Command("REG 1 256 21 0 0 1 0 0 0 0 230")
            InstAirZone.Inicio()
            Assert.True(WaitFor(Function() InstAirZone.Ciclo_Completo, 20))
            Assert.Equal({7, 21, 1, 230}, {0, 256, 259, 264}.Select(Function(r) InstAirZone.Registros(r)))
            Assert.True(InstAirZone.WriteModbus(1, 6, 259, 0))
            Assert.True(controller.Saw("RX 1 6 259 0"))
            Assert.Equal(0, InstAirZone.Registros(259))
            Assert.True(InstAirZone.WriteModbus(1, 16, 256, {22, 5}))
            Assert.True(controller.Saw("RX 1 16 256 2 22 5"))
            Assert.False(InstAirZone.WriteModbus(2, 6, 259, 3)) ' no slave 2 on the line
            Assert.Equal(0, InstAirZone.Registros(259))
            Assert.Equal(New Byte() {0, 5}, InstAirZone.ReadModbus(1, 3, 257, 1))
            Assert.Empty(InstAirZone.Respuestas) ' served after the write: nothing was posted for it
            InstAirZone.StopCom()
            Assert.False(InstAirZone.Puerto.IsOpen)
            Assert.Empty(InstAirZone.Comandos)
        End Using
    End Sub

    ''' <summary>The Modbus CRC: 01 03 00 00 00 01 goes out with 84 0A.</summary>
    <Fact>
    Public Sub ModbusCrcIsSentLowByteFirst()
        Dim crc As MethodInfo = GetType(InstAirZone).GetMethod("CRC", BindingFlags.NonPublic Or BindingFlags.Static)
        Assert.Equal(&HA84, crc.Invoke(Nothing, {New Byte() {1, 3, 0, 0, 0, 1}, 6}))
    End Sub
End Class
