''' <summary>
''' A stand-in program from stubs/ run under Mono: its standard output is collected line by line and
''' commands go to its standard input.
''' </summary>
Public Class StandIn
    Implements IDisposable

    Private ReadOnly Proc As Diagnostics.Process
    Public ReadOnly Lines As New Collections.Concurrent.ConcurrentQueue(Of String)

    Public Sub New(exe As String, args As String)
        ' The program is run from the test output folder under mono, with its path quoted in case
        ' it contains spaces.
        Dim psi As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe) & """ " & args) With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .UseShellExecute = False}
        Proc = Diagnostics.Process.Start(psi)
        ' The handler is attached before reading starts, so no early line is lost. A Nothing line
        ' marks the end of output and is skipped.
        AddHandler Proc.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then Lines.Enqueue(e.Data)
        Proc.BeginOutputReadLine()
        If Not Saw("READY") Then Throw New InvalidOperationException(exe & " did not start")
    End Sub

    ''' <summary>
    ''' Matching is by prefix, against every line collected since the last Command.
    ''' </summary>
    Public Function Saw(start As String, Optional seconds As Integer = 10) As Boolean
        Return WaitFor(Function() Lines.Any(Function(l) l.StartsWith(start)), seconds)
    End Function

    Public Sub Command(line As String)
        Dim ignored As String = Nothing
        ' Emptying the queue first means Saw after a command sees only lines printed after it.
        While Lines.TryDequeue(ignored)
        End While
        Proc.StandardInput.WriteLine(line)
        Proc.StandardInput.Flush()
        ' This waits for "OK " plus the command's first word, for example "OK ALARMA". The result
        ' is not checked, so a missing OK only costs the 10-second wait.
        WaitFor(Function() Lines.Contains("OK " & line.Split(" "c)(0)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Kill throws if the process has already exited, and that is ignored here.
            Proc.Kill()
        Catch
        End Try
    End Sub
End Class
