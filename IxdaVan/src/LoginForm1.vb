Public Class LoginForm1

    Private Sub OK_Click(sender As System.Object, e As System.EventArgs) Handles OK.Click
        Dim CDS As New ConfDataSet
        Dim ConfDataSetTableAdapters As New ConfDataSetTableAdapters.UsersTableAdapter
        ConfDataSetTableAdapters.Fill(CDS.Users)
        Dim ContactFound As Boolean = False
        For Each row As ConfDataSet.UsersRow In CDS.Users.Rows
            If (UsernameTextBox.Text = row.Nombre And PasswordTextBox.Text = row.Contraseña) Then
                ContactFound = True
                Exit For
            End If
        Next

        If (ContactFound) Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.Cancel
        End If
        Me.Close()
        Return
    End Sub

    Private Sub Cancel_Click(sender As System.Object, e As System.EventArgs) Handles Cancel.Click

        ' Cancel the logon procedure
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        Return

    End Sub

    Private Sub LoginForm1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UsernameTextBox.Text = ""
        PasswordTextBox.Text = ""
    End Sub
End Class
