''' <summary>
''' Checks the typed name and password against each row of the Users table, which a table adapter
''' reloads on every OK click. The outcome is reported only through DialogResult: OK when some row
''' matches both fields, Cancel when none does or when the user cancels. Both text boxes are cleared
''' on load. The form closes itself after either button, so the caller must read DialogResult once
''' it has been shown.
''' </summary>
Public Class LoginForm1

    Private Sub OK_Click(sender As System.Object, e As System.EventArgs) Handles OK.Click
        Dim CDS As New ConfDataSet
        Dim UsersTableAdapter As New ConfDataSetTableAdapters.UsersTableAdapter
        UsersTableAdapter.Fill(CDS.Users)
        Dim UserFound As Boolean = False
        For Each row As ConfDataSet.UsersRow In CDS.Users.Rows
            If (UsernameTextBox.Text = row.Nombre And PasswordTextBox.Text = row.Contraseña) Then
                UserFound = True
                Exit For
            End If
        Next

        If (UserFound) Then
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
