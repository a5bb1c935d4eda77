Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A working folder that holds the files IxdaVan names by their Windows paths, and the program's
''' own private steps called by name.
''' </summary>
Public Module Support
    Public ReadOnly Folder As String = MakeFolder()
    Public Const Log As String = "C:\Users\Public\Documents\log\"
    Public Const AppData As String = "C:\inetpub\wwwroot\App_Data\"

    Private Function MakeFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "ixdavan-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' Under Mono a synchronous call to the licence web service, made on a thread holding the
        ' Windows Forms synchronization context, now and then waits out its one-minute timeout
        ' (about one call in thirteen here), so the forms the tests make leave it uninstalled.
        WindowsFormsSynchronizationContext.AutoInstall = False
        Directory.SetCurrentDirectory(dir)
        Environment.SetEnvironmentVariable("FCM_OUTBOX", Path.Combine(dir, "outbox"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Conf.accdb"), "C:\Users\Public\Documents\Conf.accdb")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ConfigConModBus.cfg"), Log & "ConfigConModBus.cfg")
        Return dir
    End Function

    Public Sub WriteFile(windowsPath As String, text As String)
        File.WriteAllText(Path.Combine(Folder, windowsPath), text)
    End Sub

    Public Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
        Return m.Invoke(target, args)
    End Function

    Public Function GetPrivate(target As Object, name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim limit As Date = Date.Now.AddSeconds(seconds)
        While Date.Now < limit
            If condition() Then Return True
            Application.DoEvents()
            Thread.Sleep(50)
        End While
        Return condition()
    End Function

    ''' <summary>
    ''' Answers the dialogs a step opens: every form but the main one that shows is handed once to
    ''' the answer (posted to its own message queue, so that a dialog it opens is answered too).
    ''' </summary>
    Public Function WithDialogs(answer As Action(Of Form), action As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               answered.RemoveWhere(Function(f) f.IsDisposed OrElse Not f.Visible)
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If TypeOf f Is Form1 OrElse Not f.Visible OrElse answered.Contains(f) Then Continue For
                                   answered.Add(f)
                                   seen.Add(f.GetType().Name & ":" & f.Text)
                                   f.BeginInvoke(Sub() answer(f))
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
        End Try
        Return seen
    End Function
End Module
