Namespace My
    ''' <summary>The start: the Windows Forms application opens Form1 and ends when it closes.</summary>
    Partial Friend Class MyApplication
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            ' With IsSingleInstance False, several copies can run at once, each with its own
            ' Form1.
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            ' User-scope My.Settings values changed during the run are written back when the
            ' application shuts down.
            Me.SaveMySettingsOnExit = True
            Me.ShutdownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            ' Form1 here is the form's default instance.
            Me.MainForm = Global.IxdaVan.Form1
        End Sub
    End Class
End Namespace
