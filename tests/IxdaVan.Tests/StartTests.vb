''' <summary>The start, as the program runs it: processor id, licence dialog and the refusal.</summary>
Public Class StartTests
    <Fact>
    Public Sub LicenceIsAskedThreeTimesThenRefused()
        Using server As New StandIn("LicenseServer.exe", "http://127.0.0.1:8089/")
            Dim frm As New Form1()
            Dim seen As List(Of String) = WithDialogs(
                Sub(f)
                    If TypeOf f Is FrmLicencia Then
                        CType(f, FrmLicencia).TxtMail.Text = "cliente@example.com"
                        CType(f, FrmLicencia).TxtPass.Text = "secreto"
                        CType(f, FrmLicencia).OK_Button.PerformClick()
                    Else
                        f.Close()
                    End If
                End Sub,
                Sub() CallPrivate(frm, "Form1_Load", frm, EventArgs.Empty))
            Assert.Equal(3, seen.Where(Function(s) s.StartsWith("FrmLicencia")).Count())
            Assert.Contains(seen, Function(s) s.EndsWith(":Error"))
            Dim calls As String() = server.Lines.Where(Function(l) l.StartsWith("CALL UpdateUserIp")).ToArray()
            Assert.Equal(3, calls.Length)
            Assert.Matches("mail=cliente@example.com key=secreto mac=[0-9A-F]{16}", calls(0))
            Assert.False(File.Exists("C:\Users\Public\Documents\cav.key"))
            Assert.True(frm.IsDisposed)
        End Using
    End Sub
End Class
