' Keeps up to six device entries in six text boxes. Loading copies the shared AndroidDv list into
' the boxes. Saving rebuilds that list and a text file from the boxes that hold more than ten
' characters. Each button sends a test alert, gated by its own box's text. The TXT array, filled
' on load, is how every handler reaches the boxes.
Imports System.IO
Public Class FrmPush

    ''' <summary>
    ''' Slots 0 to 5 stay empty until FrmPush_Load assigns the boxes, so the other handlers rely on
    ''' load having run first.
    ''' </summary>
    Dim TXT(5) As TextBox
    Dim RutaFile As String = "C:\Users\Public\Documents\log\Push.txt"

    Private Sub CmdSave_Click(sender As Object, e As EventArgs) Handles CmdSave.Click
        AndroidDv.Clear()
        ' This StreamWriter constructor overwrites the file, so it holds only the latest save.
        Dim file As New System.IO.StreamWriter(RutaFile)
        Using file
            For i As Integer = 0 To 5
                ' Texts of ten characters or fewer are dropped from both file and list. Kept
                ' entries are added in box order, so if box 2 is blank, box 3's text appears in
                ' box 2 on the next load.
                If TXT(i).Text.Length > 10 Then
                    file.WriteLine(TXT(i).Text)
                    AndroidDv.Add(TXT(i).Text)
                End If
            Next
            file.Close()
        End Using
    End Sub

    Private Sub FrmPush_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TXT(0) = TextBox1
        TXT(1) = TextBox2
        TXT(2) = TextBox3
        TXT(3) = TextBox4
        TXT(4) = TextBox5
        TXT(5) = TextBox6

        For i As Integer = 0 To AndroidDv.Count - 1
            ' Only six boxes exist, so list items past index 5 are not shown.
            If i > 5 Then Exit For
            TXT(i).Text = AndroidDv(i)
        Next
    End Sub

    Private Sub SendNoti(Index As Integer)
        ' Texts of 15 characters or fewer skip sending without any message.
        If TXT(Index).Text.Length > 15 Then
            If Not My.Computer.Network.IsAvailable Then
                MessageBox.Show("Network not aviable", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            EnvioAlarmas("Probando probando!!! ;-)", Alarma.Sounds.alert1)
        End If
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SendNoti(0)
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        SendNoti(1)
    End Sub
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        SendNoti(2)
    End Sub
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        SendNoti(3)
    End Sub
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        SendNoti(4)
    End Sub
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        SendNoti(5)
    End Sub
End Class
