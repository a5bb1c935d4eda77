Public Class FrmUserEdit

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        Dim CDS As New ConfDataSet
        Dim ConfDataSetTableAdapters As New ConfDataSetTableAdapters.UsersTableAdapter
        ConfDataSetTableAdapters.Fill(CDS.Users)
        Dim Users As ConfDataSet.UsersRow = CDS.Users.Rows(1)
        Users.Nombre = Me.TxtName.Text
        Users.Contraseña = Me.TxtKey.Text
        If (CDS.HasChanges) Then
            ConfDataSetTableAdapters.Update(CDS.Users)
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
        Return
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Close()
        Return
    End Sub

End Class
