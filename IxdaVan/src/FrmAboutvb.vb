''' <summary>The about box: the program's logo, name, version and description.</summary>
Public Class FrmAboutvb
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every control has a fixed position inside the 382 by 145 client area set in the constructor.
    ''' </summary>
    Friend WithEvents LogoPictureBox As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(96, 96), .SizeMode = PictureBoxSizeMode.StretchImage}
    Friend WithEvents LabelProductName As New Label With {.Location = New Point(120, 12), .AutoSize = True}
    Friend WithEvents LabelVersion As New Label With {.Location = New Point(120, 36), .AutoSize = True}
    Friend WithEvents LabelDescription As New Label With {.Location = New Point(120, 60), .Size = New Size(250, 40)}
    ''' <summary>
    ''' Its DialogResult closes a modal dialog with OK, and as AcceptButton it also answers Enter.
    ''' </summary>
    Friend WithEvents OKButton As New Button With {.Text = "Aceptar", .Location = New Point(295, 110), .DialogResult = DialogResult.OK}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(382, 145)
        Controls.AddRange({LogoPictureBox, LabelProductName, LabelVersion, LabelDescription, OKButton})
        AcceptButton = OKButton
    End Sub

    Private Sub FrmAboutvb_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "Acerca de GaldaRo Server"
        LogoPictureBox.Image = My.Resources.Logo_Pequeño
        LabelProductName.Text = "GaldaRo Server"
        LabelVersion.Text = "Versión " & My.Application.Info.Version.ToString
        LabelDescription.Text = "Servidor de alarmas, MQTT, meteorología y energía para centrales GaldaRo."
    End Sub
End Class
