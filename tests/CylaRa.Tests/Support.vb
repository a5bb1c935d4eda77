Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A working folder that holds the files CylaRa names by their Windows paths, and calls into the
''' steps IniCom runs behind its licence check.
''' </summary>
Public Module Support
    Public ReadOnly Folder As String = MakeFolder()

    Private Function MakeFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "cylara-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Directory.SetCurrentDirectory(dir)
        Return dir
    End Function

    Public Sub WriteFile(windowsPath As String, text As String)
        File.WriteAllText(Path.Combine(Folder, windowsPath), text)
    End Sub

    Public Function CallPrivate(name As String, ParamArray args As Object()) As Object
        Dim m As MethodInfo = GetType(Inst).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static)
        Return m.Invoke(Nothing, args)
    End Function

    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 10) As Boolean
        Dim limit As Date = Date.Now.AddSeconds(seconds)
        While Date.Now < limit
            If condition() Then Return True
            Thread.Sleep(50)
        End While
        Return condition()
    End Function
End Module
