''' <summary>One row of FrmCentrales: the central's settings and a button that removes it.</summary>
Public Class CtrCentral
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Device must be set before Iniciar, which reads all its fields.
    ''' </summary>
    Public Device As Central
    Public Event delete()

    Friend WithEvents LblNombre As New Label With {.Location = New Point(0, 6), .Size = New Size(170, 16)}
    Friend WithEvents LblIp As New Label With {.Location = New Point(178, 6), .Size = New Size(100, 16)}
    Friend WithEvents LblPuerto As New Label With {.Location = New Point(278, 6), .Size = New Size(70, 16)}
    Friend WithEvents LblSegura As New Label With {.Location = New Point(350, 6), .Size = New Size(60, 16)}
    Friend WithEvents LblPass As New Label With {.Location = New Point(418, 6), .Size = New Size(90, 16)}
    Friend WithEvents CmdDelete As New Button With {.Text = "Borrar", .Location = New Point(520, 2), .Size = New Size(70, 24)}

    Public Sub New()
        Size = New Size(600, 30)
        Controls.AddRange({LblNombre, LblIp, LblPuerto, LblSegura, LblPass, CmdDelete})
    End Sub

    Public Sub Iniciar()
        LblNombre.Text = Device.Name
        LblIp.Text = Device.Ip
        LblPuerto.Text = Device.Port.ToString
        LblSegura.Text = If(Device.ConexionSegura, "Sí", "No")
        ' Shows one asterisk per key character, so "abc" gives "***"; a Nothing key gives an empty
        ' label.
        LblPass.Text = New String("*"c, If(Device.Pass, "").Length)
    End Sub

    Private Sub CmdDelete_Click(sender As Object, e As EventArgs) Handles CmdDelete.Click
        ' The central and the IpDir entry at the same index are removed together, keeping both
        ' lists parallel. If Device is not found, neither changes, but delete is still raised.
        Dim index As Integer = Form1.Centrales.IndexOf(Device)
        If index >= 0 Then
            Form1.Centrales.RemoveAt(index)
            Form1.IpDir.RemoveAt(index)
        End If
        RaiseEvent delete()
    End Sub
End Class
