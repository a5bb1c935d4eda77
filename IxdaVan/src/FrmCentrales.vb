' Shows each Central in Form1.Centrales as a CtrCentral row, lets the user add one or replace the
' whole list from an XML file, and saves through Form1.SalvarCentrales. Form1.Centrales and
' Form1.IpDir are shared lists that are filled side by side, one IP per added Central. Every
' change rebuilds the rows through CargaPantalla.
Imports System.IO
Imports System.Xml

Public Class FrmCentrales

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Form1.SalvarCentrales()

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Raised by a row's delete event; it only redraws, so the rows show whatever Form1.Centrales
    ''' holds at that moment.
    ''' </summary>
    Private Sub DeleteCentral()
        CargaPantalla()
    End Sub

    Private Sub CargaPantalla()

        ' The old rows are disposed once the click that may have come from one of them ends.
        Dim filas As Control() = Panel.Controls.Cast(Of Control).ToArray
        Panel.Controls.Clear()
        BeginInvoke(Sub() Array.ForEach(filas, Sub(f) f.Dispose()))

        Dim cont As Integer = 0
        For Each r As Central In Form1.Centrales


            Dim ctr As New CtrCentral
            AddHandler ctr.delete, AddressOf DeleteCentral


            ctr.Device = r

            ctr.Iniciar()
            ' Rows are stacked 30 pixels apart, so the third entry (cont = 2) sits at Top 60.
            ctr.Top = cont * 30
            Panel.Controls.Add(ctr)
            cont += 1

        Next r
    End Sub

    Private Sub FrmCentrales_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CargaPantalla()
    End Sub

    Private Sub CmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdNew.Click
        Dim frm As New FrmCentral
        ' The new entry reaches the shared lists only if the edit dialog returns OK; otherwise it
        ' is dropped.
        Dim dev As New Central("New", "0.0.0.1", 5000, "", False, 1)
        frm.Device = dev
        frm.Iniciar()
        Dim resp = frm.ShowDialog
        If resp = Windows.Forms.DialogResult.OK Then
            Form1.Centrales.Add(dev)
            Form1.IpDir.Add(dev.Ip)
            CargaPantalla()
        End If
    End Sub

    Private Sub CmdInst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdInst.Click
        Dim txrFile As New FileInfo("C:\inetpub\wwwroot\App_Data\Inst.xml")
        If txrFile.Exists Then
            ' Both lists are cleared first, so the file replaces the current entries rather than
            ' merging with them.
            Form1.IpDir.Clear()
            Form1.Centrales.Clear()
            Using txr As New XmlTextReader("C:\inetpub\wwwroot\App_Data\Inst.xml")
                txr.XmlResolver = Nothing
                Do While (txr.Read())
                    ' Name also matches closing Central tags, which have no attributes, so the
                    ' check below skips them.
                    Select Case txr.Name
                        Case "Central"


                            Dim nombre = txr.GetAttribute("Nombre")
                            Dim port = txr.GetAttribute("Puerto")
                            Dim key = txr.GetAttribute("Key")
                            Dim sg = txr.GetAttribute("Seguridad")
                            Dim ip = txr.GetAttribute("IP")
                            ' Any element without a name, IP or Seguridad, or with a non-numeric
                            ' Puerto, is skipped; Key may be absent, and a Seguridad value that
                            ' CBool cannot convert throws.
                            If Not IsNothing(nombre) And IsNumeric(port) And Not IsNothing(ip) And Not IsNothing(sg) Then
                                Dim dev As New Central(nombre, ip, CInt(port), key, CBool(sg), 1)
                                Form1.Centrales.Add(dev)
                                Form1.IpDir.Add(dev.Ip)
                            End If


                    End Select
                Loop
            End Using
            ' After saving, the file is reloaded through Form1.cargarXml and the dialog closes
            ' with OK.
            Form1.SalvarCentrales()
            Form1.cargarXml()
            MessageBox.Show("Archivo cargado", "GaldaRo", MessageBoxButtons.OK)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("No se encuentra archivo Inst", "GaldaRo", MessageBoxButtons.OK)

        End If

    End Sub
End Class
