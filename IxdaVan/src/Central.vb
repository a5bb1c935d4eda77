Public Class Central
	Public Ip As String = "192.168.1.200"
	Public Port As Integer = 5000
	Public Pass As String
	Public ConexionSegura As Boolean
	Public Name As String = "Nombre"
    Public Grupo As Byte = 1
    Public Alarmas As New List(Of Alarma)
    Public Sub New(ByVal Nombre As String, ByVal Adr As String, ByVal Puerto As Integer, ByVal Key As String, ByVal ClaveSegura As Boolean, ByVal Grupos As Integer)
		Me.Name = Nombre
		Me.Ip = Adr
        Me.Port = Puerto
        Me.Pass = Key
        Me.ConexionSegura = ClaveSegura
		' CByte throws OverflowException when Grupos is outside 0 to 255.
		Me.Grupo = CByte(Grupos)
	End Sub


    ''' <summary>
    ''' Returns the frame unchanged unless ConexionSegura is set; otherwise it appends each
    ''' character of Pass as one byte after the existing bytes. For example, a 4-byte frame with
    ''' Pass "ab" becomes 6 bytes, with the key in positions 4 and 5.
    ''' </summary>
    Public Function CompletarTrama(datos() As Byte) As Byte()
        If ConexionSegura Then
            Dim ModuloTrama As Integer = datos.Length
            'dimensionar
            ReDim Preserve datos(ModuloTrama + (Pass.Length - 1))

            For i As Integer = 0 To Pass.Length - 1

                ' CByte throws OverflowException for any character code above 255.
                datos(ModuloTrama + i) = CByte(AscW(Pass.Chars(i)))

            Next

        End If

        Return datos

    End Function


End Class

Public Class Alarma

    Public Nombre As String

    Public Enum Sounds As Byte
        none = 0
        alarm = 1
        alert1 = 2
        alert2 = 3
        alert3 = 4
        alert4 = 5
        alert5 = 6
        alert6 = 7
        alert7 = 8
        alert8 = 9
        alert9 = 10
        alert10 = 11
    End Enum

    Public Sonido As Sounds = Alarma.Sounds.alarm


End Class
