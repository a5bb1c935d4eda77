Imports System.IO
Public Class FrmAnalizado
    ''' <summary>
    ''' Set only by Init to an entry of ComAnalizador.Analizadores; the OK handler and UpdateData
    ''' read and change that same shared object.
    ''' </summary>
    Dim ana As Analizador
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Dim sw As StreamWriter = Nothing
        If IsNumeric(TxtPotencia.Text) Then
            Try
                ' Each analyzer gets its own file, named from ana.Number, so saving overwrites
                ' only that analyzer's settings.
                Dim ruta As String = "C:\Users\Public\Documents\log\Ana" + ana.Number.ToString + ".cfg"
                ' IsNumeric accepts decimals, so CInt rounds, e.g. "2500.5" becomes 2500. A value
                ' too large for Integer, or no model selected (SelectedIndex -1, which CByte
                ' refuses), throws here and lands in Catch before the file is opened.
                Dim Potencia As Integer = CInt(TxtPotencia.Text)
                Dim Tipo As Analizador.TipoAnalizador = CType(CByte(CmbModelo.SelectedIndex), Analizador.TipoAnalizador)
                ' The file holds four lines in this order: the power text, the hysteresis, one
                ' character per ChkList item, and the model index.
                sw = New StreamWriter(ruta)
                sw.WriteLine(TxtPotencia.Text)
                ' Fields on ana change as writing goes on, so an exception after this point leaves
                ' the earlier values already applied.
                ana.PotMax = Potencia

                sw.WriteLine(NumHisteresis.Value.ToString)
                ana.Histeresis = Convert.ToInt32(NumHisteresis.Value)
                ' Delastrados is rebuilt to the length of ChkList, in the same order, so index i
                ' always matches item i.
                ana.Delastrados.Clear()
                Dim trama As String = ""
                For i As Integer = 0 To ChkList.Items.Count - 1
                    If ChkList.GetItemChecked(i) Then
                        trama += "1"
                        ana.Delastrados.Add(True)
                    Else
                        trama += "0"
                        ana.Delastrados.Add(False)
                    End If
                Next
                ' With three items where the first and third are checked, trama is "101".
                sw.WriteLine(trama)
                ana.Tipo = Tipo
                ' The enum's numeric value is written, and Init uses that value directly as
                ' CmbModelo.SelectedIndex.
                sw.WriteLine(CInt(ana.Tipo))
                sw.Close()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Catch ex As Exception
                ' sw is still Nothing when the failure happened before the file was opened.
                If Not IsNothing(sw) Then
                    sw.Close()
                End If
                MessageBox.Show("Problemas guardando archivo", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            End Try
        Else
            MessageBox.Show("Error en potencia maxima", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            TxtPotencia.Focus()
        End If
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Sub Init(ByVal DevNumber As Integer)
        ' A device number at or beyond the count shows a message and closes the dialog with
        ' Cancel.
        If DevNumber < ComAnalizador.Analizadores.Count Then
            Me.Text = "Analizador " + DevNumber.ToString

            ana = ComAnalizador.Analizadores.Item(DevNumber)
            TxtPotencia.Text = ana.PotMax.ToString
            NumHisteresis.Value = ana.Histeresis
            For i As Integer = 0 To ana.Delastrados.Count - 1
                ' Entries past the items in ChkList are skipped, so checks appear only if the Load
                ' handler has already filled the list.
                If ChkList.Items.Count > i Then
                    If ana.Delastrados.Item(i) Then
                        ChkList.SetItemCheckState(i, CheckState.Checked)
                    Else
                        ChkList.SetItemCheckState(i, CheckState.Unchecked)
                    End If
                End If
            Next
            CmbModelo.SelectedIndex = CInt(ana.Tipo)
            ' Live readings are shown and refreshed by Timer1 only while communication is reported
            ' OK.
            If ComAnalizador.ComunicaionOK Then

                UpdateData()
                Timer1.Enabled = True
            End If
        Else

            MessageBox.Show("Configure parametros de configuracion", "Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub
    Private Sub UpdateData()
        ' The Deslastre flag alone picks the status: red "SOBRECONSUMO" when set, black "OK"
        ' otherwise.
        If ana.Deslastre Then
            LblEst1.Text = "SOBRECONSUMO"
            LblEst1.ForeColor = Color.Red
            LblEst2.ForeColor = Color.Red
        Else
            LblEst1.Text = "OK"
            LblEst1.ForeColor = Color.Black
            LblEst2.ForeColor = Color.Black
        End If
        LblFrecuencia.Text = ana.FREQUENCY.ToString + " Hz"
        LblPFACTOR.Text = ana.PFACTOR.ToString
        LblPower.Text = ana.POWER.ToString + " W"
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        UpdateData()
    End Sub

    Private Sub FrmAnalizado_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' One item per Central, in list order; that order gives the positions used in trama and
        ' Delastrados.
        For Each C As Central In My.Forms.Form1.Centrales
            ChkList.Items.Add(C.Name)
        Next
    End Sub
End Class
