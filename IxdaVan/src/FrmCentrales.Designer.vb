<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCentrales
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
        Me.components = New System.ComponentModel.Container()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.CmdInst = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.CmdNew = New System.Windows.Forms.Button()
        Me.ConfDataSetBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.ConfDataSet = New IxdaVan.ConfDataSet()
        Me.LblPass = New System.Windows.Forms.Label()
        Me.LblSeguridad = New System.Windows.Forms.Label()
        Me.LblPuerto = New System.Windows.Forms.Label()
        Me.LblIp = New System.Windows.Forms.Label()
        Me.LblNombre = New System.Windows.Forms.Label()
        Me.Panel = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.ConfDataSetBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConfDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.CmdInst, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CmdNew, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(293, 420)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(327, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'CmdInst
        '
        Me.CmdInst.Location = New System.Drawing.Point(3, 3)
        Me.CmdInst.Name = "CmdInst"
        Me.CmdInst.Size = New System.Drawing.Size(75, 23)
        Me.CmdInst.TabIndex = 3
        Me.CmdInst.Text = "Cargar Inst"
        Me.CmdInst.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(169, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancelar"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(251, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Aceptar"
        '
        'CmdNew
        '
        Me.CmdNew.Location = New System.Drawing.Point(84, 3)
        Me.CmdNew.Name = "CmdNew"
        Me.CmdNew.Size = New System.Drawing.Size(75, 23)
        Me.CmdNew.TabIndex = 2
        Me.CmdNew.Text = "New"
        Me.CmdNew.UseVisualStyleBackColor = True
        '
        'ConfDataSetBindingSource
        '
        Me.ConfDataSetBindingSource.DataSource = Me.ConfDataSet
        Me.ConfDataSetBindingSource.Position = 0
        '
        'ConfDataSet
        '
        Me.ConfDataSet.DataSetName = "ConfDataSet"
        Me.ConfDataSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'LblPass
        '
        Me.LblPass.AutoSize = True
        Me.LblPass.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPass.Location = New System.Drawing.Point(430, 23)
        Me.LblPass.Name = "LblPass"
        Me.LblPass.Size = New System.Drawing.Size(61, 13)
        Me.LblPass.TabIndex = 9
        Me.LblPass.Text = "Password"
        '
        'LblSeguridad
        '
        Me.LblSeguridad.AutoSize = True
        Me.LblSeguridad.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblSeguridad.Location = New System.Drawing.Point(362, 23)
        Me.LblSeguridad.Name = "LblSeguridad"
        Me.LblSeguridad.Size = New System.Drawing.Size(47, 13)
        Me.LblSeguridad.TabIndex = 8
        Me.LblSeguridad.Text = "Segura"
        '
        'LblPuerto
        '
        Me.LblPuerto.AutoSize = True
        Me.LblPuerto.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPuerto.Location = New System.Drawing.Point(290, 23)
        Me.LblPuerto.Name = "LblPuerto"
        Me.LblPuerto.Size = New System.Drawing.Size(58, 13)
        Me.LblPuerto.TabIndex = 7
        Me.LblPuerto.Text = "PUERTO"
        '
        'LblIp
        '
        Me.LblIp.AutoSize = True
        Me.LblIp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIp.Location = New System.Drawing.Point(190, 21)
        Me.LblIp.Name = "LblIp"
        Me.LblIp.Size = New System.Drawing.Size(19, 13)
        Me.LblIp.TabIndex = 6
        Me.LblIp.Text = "IP"
        '
        'LblNombre
        '
        Me.LblNombre.AutoSize = True
        Me.LblNombre.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNombre.Location = New System.Drawing.Point(12, 21)
        Me.LblNombre.Name = "LblNombre"
        Me.LblNombre.Size = New System.Drawing.Size(50, 13)
        Me.LblNombre.TabIndex = 5
        Me.LblNombre.Text = "Nombre"
        '
        'Panel
        '
        Me.Panel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel.Location = New System.Drawing.Point(12, 49)
        Me.Panel.Name = "Panel"
        Me.Panel.Size = New System.Drawing.Size(618, 354)
        Me.Panel.TabIndex = 10
        '
        'FrmCentrales
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(632, 461)
        Me.Controls.Add(Me.Panel)
        Me.Controls.Add(Me.LblPass)
        Me.Controls.Add(Me.LblSeguridad)
        Me.Controls.Add(Me.LblPuerto)
        Me.Controls.Add(Me.LblIp)
        Me.Controls.Add(Me.LblNombre)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCentrales"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Devices"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.ConfDataSetBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConfDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents ConfDataSetBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents ConfDataSet As IxdaVan.ConfDataSet
    Friend WithEvents LblPass As System.Windows.Forms.Label
    Friend WithEvents LblSeguridad As System.Windows.Forms.Label
    Friend WithEvents LblPuerto As System.Windows.Forms.Label
    Friend WithEvents LblIp As System.Windows.Forms.Label
    Friend WithEvents LblNombre As System.Windows.Forms.Label
    Friend WithEvents Panel As System.Windows.Forms.Panel
    Friend WithEvents CmdNew As System.Windows.Forms.Button
    Friend WithEvents CmdInst As System.Windows.Forms.Button
End Class
