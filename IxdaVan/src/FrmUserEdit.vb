''' <summary>
''' Overwrites the name and password of the second row (index 1) of the Users table with the
''' dialog's text. A fresh table adapter loads the table and writes it back only when the data set
''' reports changes. OK closes with DialogResult.OK, and Cancel closes with DialogResult.Cancel
''' without saving.
''' </summary>
Public Class FrmUserEdit

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        Dim CDS As New ConfDataSet
        Dim UsersTableAdapter As New ConfDataSetTableAdapters.UsersTableAdapter
        UsersTableAdapter.Fill(CDS.Users)
        Dim User As ConfDataSet.UsersRow = CDS.Users.Rows(1)
        User.Nombre = Me.TxtName.Text
        User.Contraseña = Me.TxtKey.Text
        If (CDS.HasChanges) Then
            UsersTableAdapter.Update(CDS.Users)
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
