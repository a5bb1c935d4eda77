''' <summary>Edits one central (Device): name, IP, port, key and secure connection.</summary>
Public Class FrmCentral
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set Device and call Iniciar before showing. OK writes straight into this same object, so
    ''' Cancel is the only way to leave it untouched.
    ''' </summary>
    Public Device As Central

    Friend WithEvents TxtNombre As New TextBox With {.Location = New Point(100, 12), .Size = New Size(180, 20)}
    Friend WithEvents TxtIp As New TextBox With {.Location = New Point(100, 40), .Size = New Size(180, 20)}
    ''' <summary>
    ''' Setting Value outside 0 to 65535 throws, so Iniciar fails on a stored port beyond that
    ''' range.
    ''' </summary>
    Friend WithEvents NumPuerto As New NumericUpDown With {.Location = New Point(100, 68), .Size = New Size(90, 20), .Maximum = 65535}
    ''' <summary>
    ''' MaxLength limits only typing, so a longer stored key set by Iniciar still appears in full.
    ''' </summary>
    Friend WithEvents TxtKey As New TextBox With {.Location = New Point(100, 96), .Size = New Size(180, 20), .MaxLength = 8}
    Friend WithEvents ChkSegura As New CheckBox With {.Text = "Conexión segura", .Location = New Point(100, 124), .AutoSize = True}
    Friend WithEvents OK_Button As New Button With {.Text = "Aceptar", .Location = New Point(124, 156)}
    ''' <summary>
    ''' OK has no DialogResult, so a failed check keeps the form open. Cancel, by click or Esc,
    ''' closes without touching Device.
    ''' </summary>
    Friend WithEvents Cancel_Button As New Button With {.Text = "Cancelar", .Location = New Point(205, 156), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Central"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(294, 192)
        ' Labels go every 28 pixels from 15, matching the text boxes at 12, 40, 68 and 96.
        Dim y As Integer = 15
        For Each caption As String In {"Nombre", "IP", "Puerto", "Password"}
            Controls.Add(New Label With {.Text = caption, .Location = New Point(12, y), .AutoSize = True})
            y += 28
        Next
        Controls.AddRange({TxtNombre, TxtIp, NumPuerto, TxtKey, ChkSegura, OK_Button, Cancel_Button})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
    End Sub

    Public Sub Iniciar()
        TxtNombre.Text = Device.Name
        TxtIp.Text = Device.Ip
        NumPuerto.Value = Device.Port
        TxtKey.Text = Device.Pass
        ChkSegura.Checked = Device.ConexionSegura
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim address As Net.IPAddress = Nothing
        If TxtNombre.Text.Trim = "" Or Not Net.IPAddress.TryParse(TxtIp.Text, address) Then
            MessageBox.Show("Nombre o IP no válidos", "Central", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' The name is stored trimmed, the IP exactly as typed.
        Device.Name = TxtNombre.Text.Trim
        Device.Ip = TxtIp.Text
        Device.Port = CInt(NumPuerto.Value)
        Device.Pass = TxtKey.Text
        Device.ConexionSegura = ChkSegura.Checked
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
