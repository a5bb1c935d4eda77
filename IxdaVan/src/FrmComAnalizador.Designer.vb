<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmComAnalizador
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.CmdEnaCom = New System.Windows.Forms.Button()
        Me.CmdGuardar = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.DrpCom = New System.Windows.Forms.ComboBox()
        Me.DrpVelocidad = New System.Windows.Forms.ComboBox()
        Me.DrpParidad = New System.Windows.Forms.ComboBox()
        Me.DrpNBit = New System.Windows.Forms.ComboBox()
        Me.DrpBitStop = New System.Windows.Forms.ComboBox()
        Me.NumDevice = New System.Windows.Forms.NumericUpDown()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.NumDevice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.CmdEnaCom, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CmdGuardar, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 2, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(91, 223)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(265, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'CmdEnaCom
        '
        Me.CmdEnaCom.Location = New System.Drawing.Point(76, 3)
        Me.CmdEnaCom.Name = "CmdEnaCom"
        Me.CmdEnaCom.Size = New System.Drawing.Size(108, 23)
        Me.CmdEnaCom.TabIndex = 8
        Me.CmdEnaCom.Text = "Conectar"
        Me.CmdEnaCom.UseVisualStyleBackColor = True
        '
        'CmdGuardar
        '
        Me.CmdGuardar.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CmdGuardar.Location = New System.Drawing.Point(3, 3)
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(67, 23)
        Me.CmdGuardar.TabIndex = 0
        Me.CmdGuardar.Text = "Aceptar"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(192, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancelar"
        '
        'DrpCom
        '
        Me.DrpCom.FormattingEnabled = True
        Me.DrpCom.Location = New System.Drawing.Point(174, 3)
        Me.DrpCom.Name = "DrpCom"
        Me.DrpCom.Size = New System.Drawing.Size(121, 21)
        Me.DrpCom.TabIndex = 1
        '
        'DrpVelocidad
        '
        Me.DrpVelocidad.FormattingEnabled = True
        Me.DrpVelocidad.Items.AddRange(New Object() {"2400", "9600", "19200", "38400", "57600", "115200"})
        Me.DrpVelocidad.Location = New System.Drawing.Point(174, 30)
        Me.DrpVelocidad.Name = "DrpVelocidad"
        Me.DrpVelocidad.Size = New System.Drawing.Size(121, 21)
        Me.DrpVelocidad.TabIndex = 2
        '
        'DrpParidad
        '
        Me.DrpParidad.FormattingEnabled = True
        Me.DrpParidad.Items.AddRange(New Object() {"Even", "Mark", "None", "Odd", "Space"})
        Me.DrpParidad.Location = New System.Drawing.Point(174, 57)
        Me.DrpParidad.Name = "DrpParidad"
        Me.DrpParidad.Size = New System.Drawing.Size(121, 21)
        Me.DrpParidad.TabIndex = 3
        '
        'DrpNBit
        '
        Me.DrpNBit.FormattingEnabled = True
        Me.DrpNBit.Items.AddRange(New Object() {"7", "8"})
        Me.DrpNBit.Location = New System.Drawing.Point(174, 84)
        Me.DrpNBit.Name = "DrpNBit"
        Me.DrpNBit.Size = New System.Drawing.Size(121, 21)
        Me.DrpNBit.TabIndex = 4
        '
        'DrpBitStop
        '
        Me.DrpBitStop.FormattingEnabled = True
        Me.DrpBitStop.Items.AddRange(New Object() {"Ninguno", "1", "2"})
        Me.DrpBitStop.Location = New System.Drawing.Point(174, 111)
        Me.DrpBitStop.Name = "DrpBitStop"
        Me.DrpBitStop.Size = New System.Drawing.Size(121, 21)
        Me.DrpBitStop.TabIndex = 5
        '
        'NumDevice
        '
        Me.NumDevice.Location = New System.Drawing.Point(174, 138)
        Me.NumDevice.Name = "NumDevice"
        Me.NumDevice.Size = New System.Drawing.Size(121, 20)
        Me.NumDevice.TabIndex = 6
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.Label2, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DrpCom, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.NumDevice, 1, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.DrpVelocidad, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.DrpBitStop, 1, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.DrpParidad, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.DrpNBit, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label3, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label4, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label5, 0, 6)
        Me.TableLayoutPanel2.Controls.Add(Me.Label6, 0, 7)
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 0, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(12, 24)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 8
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(342, 162)
        Me.TableLayoutPanel2.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Velocidad"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "PARIDAD"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 81)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Nº BIT"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 108)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "BIT STOP"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 135)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(91, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Nº ANALIZADOR"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Nº PUERTO"
        '
        'FrmComAnalizador
        '
        Me.AcceptButton = Me.CmdGuardar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(368, 264)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmComAnalizador"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Com Analizdores"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.NumDevice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CmdGuardar As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents DrpCom As System.Windows.Forms.ComboBox
    Friend WithEvents DrpVelocidad As System.Windows.Forms.ComboBox
    Friend WithEvents DrpParidad As System.Windows.Forms.ComboBox
    Friend WithEvents DrpNBit As System.Windows.Forms.ComboBox
    Friend WithEvents DrpBitStop As System.Windows.Forms.ComboBox
    Friend WithEvents NumDevice As System.Windows.Forms.NumericUpDown
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CmdEnaCom As System.Windows.Forms.Button
End Class
