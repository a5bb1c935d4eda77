<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMeteo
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CmdUpdate = New System.Windows.Forms.Button()
        Me.TxtFile = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.LblViento = New System.Windows.Forms.Label()
        Me.LblDirecionViento = New System.Windows.Forms.Label()
        Me.LblPrecipitacionTotal = New System.Windows.Forms.Label()
        Me.Lblhumedad_relativa = New System.Windows.Forms.Label()
        Me.Lbltemperatura = New System.Windows.Forms.Label()
        Me.Lblnieve = New System.Windows.Forms.Label()
        Me.Lblprecipitacion = New System.Windows.Forms.Label()
        Me.LblOcaso = New System.Windows.Forms.Label()
        Me.LblOrto = New System.Windows.Forms.Label()
        Me.CmdGuardar = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.CmdEnviarDatos = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TxtFile)
        Me.GroupBox1.Controls.Add(Me.CmdUpdate)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 38)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(399, 80)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Archivo de meteorologia"
        '
        'CmdUpdate
        '
        Me.CmdUpdate.Location = New System.Drawing.Point(308, 51)
        Me.CmdUpdate.Name = "CmdUpdate"
        Me.CmdUpdate.Size = New System.Drawing.Size(75, 23)
        Me.CmdUpdate.TabIndex = 1
        Me.CmdUpdate.Text = "UPDATE"
        Me.CmdUpdate.UseVisualStyleBackColor = True
        '
        'TxtFile
        '
        Me.TxtFile.Location = New System.Drawing.Point(7, 20)
        Me.TxtFile.Name = "TxtFile"
        Me.TxtFile.Size = New System.Drawing.Size(376, 20)
        Me.TxtFile.TabIndex = 2
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.LblViento)
        Me.GroupBox2.Controls.Add(Me.LblDirecionViento)
        Me.GroupBox2.Controls.Add(Me.LblPrecipitacionTotal)
        Me.GroupBox2.Controls.Add(Me.Lblhumedad_relativa)
        Me.GroupBox2.Controls.Add(Me.Lbltemperatura)
        Me.GroupBox2.Controls.Add(Me.Lblnieve)
        Me.GroupBox2.Controls.Add(Me.Lblprecipitacion)
        Me.GroupBox2.Controls.Add(Me.LblOcaso)
        Me.GroupBox2.Controls.Add(Me.LblOrto)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 150)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(399, 156)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Datos Actuales"
        '
        'LblViento
        '
        Me.LblViento.AutoSize = True
        Me.LblViento.Location = New System.Drawing.Point(51, 130)
        Me.LblViento.Name = "LblViento"
        Me.LblViento.Size = New System.Drawing.Size(39, 13)
        Me.LblViento.TabIndex = 18
        Me.LblViento.Text = "Label3"
        '
        'LblDirecionViento
        '
        Me.LblDirecionViento.AutoSize = True
        Me.LblDirecionViento.Location = New System.Drawing.Point(51, 117)
        Me.LblDirecionViento.Name = "LblDirecionViento"
        Me.LblDirecionViento.Size = New System.Drawing.Size(39, 13)
        Me.LblDirecionViento.TabIndex = 17
        Me.LblDirecionViento.Text = "Label3"
        '
        'LblPrecipitacionTotal
        '
        Me.LblPrecipitacionTotal.AutoSize = True
        Me.LblPrecipitacionTotal.Location = New System.Drawing.Point(51, 104)
        Me.LblPrecipitacionTotal.Name = "LblPrecipitacionTotal"
        Me.LblPrecipitacionTotal.Size = New System.Drawing.Size(39, 13)
        Me.LblPrecipitacionTotal.TabIndex = 16
        Me.LblPrecipitacionTotal.Text = "Label3"
        '
        'Lblhumedad_relativa
        '
        Me.Lblhumedad_relativa.AutoSize = True
        Me.Lblhumedad_relativa.Location = New System.Drawing.Point(51, 91)
        Me.Lblhumedad_relativa.Name = "Lblhumedad_relativa"
        Me.Lblhumedad_relativa.Size = New System.Drawing.Size(39, 13)
        Me.Lblhumedad_relativa.TabIndex = 15
        Me.Lblhumedad_relativa.Text = "Label3"
        '
        'Lbltemperatura
        '
        Me.Lbltemperatura.AutoSize = True
        Me.Lbltemperatura.Location = New System.Drawing.Point(51, 78)
        Me.Lbltemperatura.Name = "Lbltemperatura"
        Me.Lbltemperatura.Size = New System.Drawing.Size(39, 13)
        Me.Lbltemperatura.TabIndex = 14
        Me.Lbltemperatura.Text = "Label2"
        '
        'Lblnieve
        '
        Me.Lblnieve.AutoSize = True
        Me.Lblnieve.Location = New System.Drawing.Point(51, 65)
        Me.Lblnieve.Name = "Lblnieve"
        Me.Lblnieve.Size = New System.Drawing.Size(39, 13)
        Me.Lblnieve.TabIndex = 13
        Me.Lblnieve.Text = "Label1"
        '
        'Lblprecipitacion
        '
        Me.Lblprecipitacion.AutoSize = True
        Me.Lblprecipitacion.Location = New System.Drawing.Point(51, 52)
        Me.Lblprecipitacion.Name = "Lblprecipitacion"
        Me.Lblprecipitacion.Size = New System.Drawing.Size(39, 13)
        Me.Lblprecipitacion.TabIndex = 12
        Me.Lblprecipitacion.Text = "Label3"
        '
        'LblOcaso
        '
        Me.LblOcaso.AutoSize = True
        Me.LblOcaso.Location = New System.Drawing.Point(51, 39)
        Me.LblOcaso.Name = "LblOcaso"
        Me.LblOcaso.Size = New System.Drawing.Size(39, 13)
        Me.LblOcaso.TabIndex = 11
        Me.LblOcaso.Text = "Label2"
        '
        'LblOrto
        '
        Me.LblOrto.AutoSize = True
        Me.LblOrto.Location = New System.Drawing.Point(51, 26)
        Me.LblOrto.Name = "LblOrto"
        Me.LblOrto.Size = New System.Drawing.Size(39, 13)
        Me.LblOrto.TabIndex = 10
        Me.LblOrto.Text = "Label1"
        '
        'CmdGuardar
        '
        Me.CmdGuardar.Location = New System.Drawing.Point(320, 334)
        Me.CmdGuardar.Name = "CmdGuardar"
        Me.CmdGuardar.Size = New System.Drawing.Size(75, 23)
        Me.CmdGuardar.TabIndex = 3
        Me.CmdGuardar.Text = "Guardar"
        Me.CmdGuardar.UseVisualStyleBackColor = True
        '
        'CmdCancel
        '
        Me.CmdCancel.Location = New System.Drawing.Point(239, 334)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.CmdCancel.TabIndex = 4
        Me.CmdCancel.Text = "Cancelar"
        Me.CmdCancel.UseVisualStyleBackColor = True
        '
        'CmdEnviarDatos
        '
        Me.CmdEnviarDatos.Location = New System.Drawing.Point(27, 334)
        Me.CmdEnviarDatos.Name = "CmdEnviarDatos"
        Me.CmdEnviarDatos.Size = New System.Drawing.Size(186, 23)
        Me.CmdEnviarDatos.TabIndex = 5
        Me.CmdEnviarDatos.Text = "ENVIAR DATOS"
        Me.CmdEnviarDatos.UseVisualStyleBackColor = True
        '
        'FrmMeteo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(423, 369)
        Me.Controls.Add(Me.CmdEnviarDatos)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.CmdGuardar)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "FrmMeteo"
        Me.Text = "Configuracion Meteo"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TxtFile As TextBox
    Friend WithEvents CmdUpdate As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents LblViento As Label
    Friend WithEvents LblDirecionViento As Label
    Friend WithEvents LblPrecipitacionTotal As Label
    Friend WithEvents Lblhumedad_relativa As Label
    Friend WithEvents Lbltemperatura As Label
    Friend WithEvents Lblnieve As Label
    Friend WithEvents Lblprecipitacion As Label
    Friend WithEvents LblOcaso As Label
    Friend WithEvents LblOrto As Label
    Friend WithEvents CmdGuardar As Button
    Friend WithEvents CmdCancel As Button
    Friend WithEvents CmdEnviarDatos As Button
End Class
