''' <summary>
''' Shows weather values read from a file whose path the user can edit. UpdateDatos points the
''' shared FileMeteo at the typed path, calls GetMeteo, fills the labels from shared values, then
''' puts the previous path back. So the typed path is only tried out, unless CmdGuardar keeps it and
''' saves the configuration through Form1.
''' </summary>
Public Class FrmMeteo

    Private Sub FrmMeteo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TxtFile.Text = FileMeteo
        UpdateDatos()
    End Sub

    Private Sub UpdateDatos()

        ' Holds the saved path so it can be put back at the end.
        Dim file As String = FileMeteo
        If FileMeteo <> TxtFile.Text Then FileMeteo = TxtFile.Text

        GetMeteo()

            ' The labels show the shared values as they stand after GetMeteo returns.
            LblOcaso.Text = "Ocaso " & ocaso
            LblOrto.Text = "Orto " & orto
            Lblhumedad_relativa.Text = "Humedad Relativa " & humedad_relativa
            Lblprecipitacion.Text = "Precipitación " & precipitacion
            Lblnieve.Text = "Nieve " & nieve
            Lbltemperatura.Text = "Temperatura " & temperatura
        LblPrecipitacionTotal.Text = "Total de LLuvia " & PrecipitacionTotal.ToString
        LblDirecionViento.Text = "Direccion Viento " & VientoDir
        LblViento.Text = "Velocidad Viento " & WindSpeed

        If file <> TxtFile.Text Then FileMeteo = file

    End Sub

    Private Sub CmdUpdate_Click(sender As Object, e As EventArgs) Handles CmdUpdate.Click
        UpdateDatos()
    End Sub

    Private Sub CmdCancel_Click(sender As Object, e As EventArgs) Handles CmdCancel.Click
        Me.Close()
    End Sub

    Private Sub CmdGuardar_Click(sender As Object, e As EventArgs) Handles CmdGuardar.Click
        ' The path is set before GuardarConfiguracion runs, so the typed path is what gets saved.
        FileMeteo = TxtFile.Text
        Form1.GuardarConfiguracion()
        Me.Close()
    End Sub

    Private Sub CmdEnviarDatos_Click(sender As Object, e As EventArgs) Handles CmdEnviarDatos.Click

        UpdateDatos()
        ' SendMeteo runs after UpdateDatos has already put FileMeteo back to the saved path.
        Form1.SendMeteo()

    End Sub
End Class
