' Dialog that edits the serial settings for the ComAnalizador link, stores them in a fixed text
' file, and starts or stops the connection. Load fills the port list and restores saved values,
' Connect saves and then toggles the link, and AjustarEstado locks the fields while
' ComAnalizador.ComunicaionOK is true.
Imports System.IO.Ports
Imports System.IO

Public Class FrmComAnalizador
    Const Ruta As String = "C:\Users\Public\Documents\log\ConfigConModBus.cfg"
    Private Sub SaveFile()
        Dim Oline As String
        ' Six values are joined by CRLF, one per line, in the order the load handler reads them
        ' back: device number, port, speed, parity, data bits, stop bits.
        Oline = NumDevice.Value.ToString & vbCrLf + DrpCom.SelectedItem + vbCrLf + DrpVelocidad.SelectedItem + vbCrLf + DrpParidad.SelectedItem + vbCrLf + DrpNBit.SelectedItem + vbCrLf + DrpBitStop.SelectedItem
        ' False overwrites the previous file, and a missing log folder makes this constructor
        ' throw.
        Dim MyStreamWriter As New StreamWriter(Ruta, False)
        MyStreamWriter.WriteLine(Oline)
        MyStreamWriter.Close()
    End Sub
    Private Sub InicioConexion()

        ' The button caption stands in for the connection state, since AjustarEstado sets it from
        ' ComunicaionOK after every toggle.
        If CmdEnaCom.Text = "DESCONECTAR" Then
            ComAnalizador.StopCom()
        Else
            ComAnalizador.IniCOM()
        End If

        AjustarEstado()
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        Call SaveFile()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub CmdEnaCom_Click(sender As Object, e As EventArgs) Handles CmdEnaCom.Click
        ' Saving first makes the file match the current selections before the link starts or
        ' stops.
        Call SaveFile()
        Call InicioConexion()

    End Sub
    Private Sub AjustarEstado()
        ' While connected, the settings and Save are disabled, but CmdEnaCom stays enabled so the
        ' user can disconnect.
        CmdGuardar.Enabled = Not (ComAnalizador.ComunicaionOK)
        DrpBitStop.Enabled = Not (ComAnalizador.ComunicaionOK)
        DrpCom.Enabled = Not (ComAnalizador.ComunicaionOK)
        DrpNBit.Enabled = Not (ComAnalizador.ComunicaionOK)
        DrpParidad.Enabled = Not (ComAnalizador.ComunicaionOK)
        DrpVelocidad.Enabled = Not (ComAnalizador.ComunicaionOK)
        NumDevice.Enabled = Not (ComAnalizador.ComunicaionOK)
        If ComAnalizador.ComunicaionOK Then
            CmdEnaCom.Text = "DESCONECTAR"
        Else
            CmdEnaCom.Text = "CONECTAR"
        End If
    End Sub
    Private Sub FrmComAnalizador_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Ports and saved settings load only while the port list is still empty.
        If DrpCom.Items.Count = 0 Then
            For Each sp As String In SerialPort.GetPortNames()
                DrpCom.Items.Add(sp)
            Next
            ' Without the file the settings start empty, and saving creates it.
            If File.Exists(Ruta) Then
                Dim configuracion As New StreamReader(Ruta)
                ' Reads must keep the SaveFile order. A non-numeric first line throws here.
                NumDevice.Value = CInt(configuracion.ReadLine)
                DrpCom.SelectedItem = configuracion.ReadLine
                DrpVelocidad.SelectedItem = configuracion.ReadLine
                DrpParidad.SelectedItem = configuracion.ReadLine
                DrpNBit.SelectedItem = configuracion.ReadLine
                DrpBitStop.SelectedItem = configuracion.ReadLine
                configuracion.Close()
            End If
        End If
        ' Runs even when nothing was loaded, so a link that is already open shows as connected.
        AjustarEstado()
    End Sub
End Class
