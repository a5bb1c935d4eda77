' Stand-in for WMI behind GetObject("winmgmts:..."). This module is in the global namespace, so a
' program's unqualified GetObject binds here before the runtime's Interaction.GetObject: for the
' winmgmts: moniker it returns a service whose ExecQuery("Select * from Win32_Processor") lists
' this machine's processors, with the ProcessorId that Windows reports (CPUID leaf 1, EDX then
' EAX) rebuilt from /proc/cpuinfo; any other name goes on to the runtime's own GetObject.
Public Module WmiMoniker
    Public Function GetObject(Optional PathName As String = Nothing, Optional [Class] As String = Nothing) As Object
        If PathName IsNot Nothing AndAlso PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then
            Return New WmiService()
        End If
        Return Interaction.GetObject(PathName, [Class])
    End Function
End Module

Public Class WmiService
    Public Function ExecQuery(query As String) As List(Of Win32_Processor)
        If Not query.Trim().EndsWith("from Win32_Processor", StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("Only Win32_Processor is served: " & query)
        End If
        Dim processors As New List(Of Win32_Processor)
        Dim fields As New Dictionary(Of String, String)
        For Each line As String In IO.File.ReadAllLines("/proc/cpuinfo").Concat({""})
            Dim colon As Integer = line.IndexOf(":"c)
            If colon > 0 Then
                fields(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            ElseIf fields.ContainsKey("processor") Then
                processors.Add(New Win32_Processor(fields))
                fields = New Dictionary(Of String, String)
            End If
        Next
        Return processors
    End Function
End Class

Public Class Win32_Processor
    ' CPUID leaf 1 EDX bits, in order from bit 0, as /proc/cpuinfo names them ("" for reserved).
    Private Shared ReadOnly EdxFlags As String() = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep",
        "mtrr", "pge", "mca", "cmov", "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}

    Public ReadOnly Property ProcessorId As String
    Public ReadOnly Property Name As String

    Friend Sub New(fields As Dictionary(Of String, String))
        Dim value As Func(Of String, Integer) = Function(k) If(fields.ContainsKey(k), CInt(fields(k)), 0)
        Dim family As Integer = value("cpu family"), model As Integer = value("model"), stepping As Integer = value("stepping")
        Dim eax As Long = stepping Or ((model And 15) << 4) Or (Math.Min(family, 15) << 8) Or (((model >> 4) And 15) << 16) Or (Math.Max(family - 15, 0) << 20)
        Dim flags As New HashSet(Of String)(If(fields.ContainsKey("flags"), fields("flags"), "").Split(" "c))
        Dim edx As Long = 0
        For bit As Integer = 0 To EdxFlags.Length - 1
            If EdxFlags(bit) <> "" AndAlso flags.Contains(EdxFlags(bit)) Then edx = edx Or (1L << bit)
        Next
        ProcessorId = edx.ToString("X8") & eax.ToString("X8")
        Name = If(fields.ContainsKey("model name"), fields("model name"), "")
    End Sub
End Class
