''' <summary>Asks for the licence account (mail and password) that Form1.Licencia sends to the service.</summary>
Public Class FrmLicencia
    Inherits System.Windows.Forms.Form

    Friend WithEvents LblMail As New Label With {.Text = "Correo", .Location = New Point(12, 15), .AutoSize = True}
    Friend WithEvents TxtMail As New TextBox With {.Location = New Point(100, 12), .Size = New Size(220, 20)}
    Friend WithEvents LblPass As New Label With {.Text = "Contraseña", .Location = New Point(12, 45), .AutoSize = True}
    ''' <summary>
    ''' PasswordChar only masks what is shown on screen; TxtPass.Text still holds the password as
    ''' typed, so reading it gives the plain value.
    ''' </summary>
    Friend WithEvents TxtPass As New TextBox With {.Location = New Point(100, 42), .Size = New Size(220, 20), .PasswordChar = "*"c}
    ''' <summary>
    ''' Setting DialogResult on the buttons means a click closes the form when it is shown with
    ''' ShowDialog and returns OK or Cancel, with no Click handler needed.
    ''' </summary>
    Friend WithEvents OK_Button As New Button With {.Text = "Aceptar", .Location = New Point(164, 78), .DialogResult = DialogResult.OK}
    Friend WithEvents Cancel_Button As New Button With {.Text = "Cancelar", .Location = New Point(245, 78), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Licencia"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(334, 115)
        Controls.AddRange({LblMail, TxtMail, LblPass, TxtPass, OK_Button, Cancel_Button})
        ' Enter triggers Aceptar and Esc triggers Cancelar, so the keyboard gives the same results
        ' as clicking.
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
    End Sub
End Class
