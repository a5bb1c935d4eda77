''' <summary>
''' Models one power analyzer. Its settings come from a numbered .cfg file that the constructor
''' reads, and its measurements are kept in public fields. Each write to POWER compares the reading
''' with PotMax plus or minus a hysteresis band. It raises Deslatre_Start once when the reading
''' climbs above the band and Deslatre_End once when it drops below, and Deslastre records which
''' edge was crossed last.
''' </summary>
Public Class Analizador
    Public Number As Integer = 1
    Public Event Deslatre_Start(ByRef an As Analizador)
    Public Event Deslatre_End(ByRef an As Analizador)
    Public PotMax As Integer = 5000
    Public Histeresis As Integer = 10
    Public Delastrados As New List(Of Boolean)
    Public Deslastre As Boolean = False
    Public Tipo As TipoAnalizador = TipoAnalizador.SDM120

    Public Property POWER As Single
        Get
            Return POW
        End Get
        Set(value As Single)
            POW = value
            ' Band half-width as a percentage of PotMax, rounded to Integer. With PotMax 5000 and
            ' Histeresis 10, hiss is 500, so shedding starts above 5500 and ends below 4500, and
            ' readings in between keep the current state.
            Dim hiss As Integer = PotMax * Histeresis / 100
            If POW > (hiss + PotMax) Then
                If Not Deslastre Then
                    ' The event is raised before Deslastre changes, so handlers still see the
                    ' previous state.
                    RaiseEvent Deslatre_Start(Me)
                    Deslastre = True
                End If
            ElseIf POW < PotMax - hiss Then
                If Deslastre Then
                    RaiseEvent Deslatre_End(Me)
                    Deslastre = False
                End If
            End If

        End Set
    End Property
    Public VOLTAGE, CURRENT As Single
    Public POW As Single

    Public VOLTAMPS, PFACTOR, FREQUENCY, ENERGY, INDUCTIVA, CAPACITIVA, COSENO As Single
    Public VOLT(2), AMP(2), PActiva(2), PReactiva(2), PF(2) As Single

    Sub New(Optional Number As Integer = 1)
        'inicio archivo de configuracion
        Dim readF As System.IO.StreamReader
        Me.Number = Number
        Try
            ' The file holds, one per line, PotMax, Histeresis, a string of 0/1 characters and the
            ' analyzer type as its numeric value. If the file is absent, the field defaults stay.
            Dim strFilePath As String = "C:\Users\Public\Documents\log\Ana" + Number.ToString + ".cfg"
            If My.Computer.FileSystem.FileExists(strFilePath) = True Then

                readF = New System.IO.StreamReader(strFilePath)
                PotMax = readF.ReadLine
                Histeresis = readF.ReadLine

                Dim linea As String
                linea = readF.ReadLine
                If Not IsNothing(linea) Then

                    ' Each character adds one Delastrados entry: "101" gives True, False, True,
                    ' and any character other than "1" counts as False.
                    For x = 0 To linea.Length - 1
                        If linea(x) = "1" Then
                            Delastrados.Add(True)
                        Else
                            Delastrados.Add(False)
                        End If
                    Next
                End If
                linea = readF.ReadLine
                If Not IsNothing(linea) Then
                    Tipo = linea
                End If

                readF.Close()

            End If

        Catch ex As Exception
            ' Values read before the failure stay assigned, and the reader is closed only if it
            ' was opened.
            If Not IsNothing(readF) Then readF.Close()
            ComunicaionOK = False
        End Try

    End Sub
    Enum TipoAnalizador As Byte
        SDM120 = 0
        CIRCUITOR_MINI = 1
    End Enum
    Public ReadOnly Property Monofasico As Boolean
        Get
            If Me.Tipo = TipoAnalizador.SDM120 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

End Class
