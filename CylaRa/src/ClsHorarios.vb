''' <summary>
''' Keeps Horario entries in ascending OrderValue order; Add inserts each new entry before the first
''' one with an equal or larger OrderValue.
''' </summary>
Public Class ClsHorarios
    Public Horarios As New List(Of Horario)


    Public Sub Add(Hor As Horario)
        If Horarios.Count < 1 Then
            Horarios.Add(Hor)
            Return
        End If
        For I = 0 To Horarios.Count - 1

            ' Because the comparison is <=, a new entry goes ahead of existing entries with the
            ' same value.
            If Hor.OrderValue <= Horarios(I).OrderValue Then
                Horarios.Insert(I, Hor)
                Return
            End If
        Next
        Horarios.Add(Hor)
    End Sub
End Class
