' The web site's part, and no more: start CylaRa, set one circuit, stop.
' Usage: mono Example.exe <central> <circuit> <value>   (run in the installation's working folder)
Module Program
    Sub Main(args As String())
        Inst.IniCom()
        If Inst.Centrales.Count = 0 Then
            Console.WriteLine("No centrals: the licence check refused or inst.xml is missing.")
            Return
        End If
        If args.Length = 3 Then
            Inst.SetCircuit(CByte(args(2)), CByte(args(0)), CByte(args(1)))
            Dim c As ClsCircuito = Inst.Centrales(CInt(args(0))).Circuitos(CInt(args(1)))
            Console.WriteLine(c.Nombre & " = " & c.Valor)
        End If
        Inst.Finalizar(True)
    End Sub
End Module
