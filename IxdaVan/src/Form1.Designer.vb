<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.LblIp = New System.Windows.Forms.Label()
        Me.TimServer = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ArchivoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigurarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CerrarSesionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComunicacionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModbusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PushToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuEnergia = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuMeteo = New System.Windows.Forms.ToolStripMenuItem()
        Me.MnuCentrales = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAcercaDe = New System.Windows.Forms.ToolStripMenuItem()
        Me.TxtCom = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabCom = New System.Windows.Forms.TabPage()
        Me.TabAlarma = New System.Windows.Forms.TabPage()
        Me.TxtAlarmas = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabCom.SuspendLayout()
        Me.TabAlarma.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 5000
        '
        'LblIp
        '
        Me.LblIp.AutoSize = True
        Me.LblIp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblIp.Location = New System.Drawing.Point(12, 40)
        Me.LblIp.Name = "LblIp"
        Me.LblIp.Size = New System.Drawing.Size(87, 20)
        Me.LblIp.TabIndex = 1
        Me.LblIp.Text = "Ip Publica="
        '
        'TimServer
        '
        Me.TimServer.Enabled = True
        Me.TimServer.Interval = 60000
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ArchivoToolStripMenuItem, Me.ComunicacionesToolStripMenuItem, Me.MnuEnergia, Me.AboutToolStripMenuItem, Me.mnuAcercaDe})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(576, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ArchivoToolStripMenuItem
        '
        Me.ArchivoToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LogToolStripMenuItem, Me.ConfigurarToolStripMenuItem, Me.CerrarSesionToolStripMenuItem})
        Me.ArchivoToolStripMenuItem.Name = "ArchivoToolStripMenuItem"
        Me.ArchivoToolStripMenuItem.Size = New System.Drawing.Size(42, 20)
        Me.ArchivoToolStripMenuItem.Text = "User"
        '
        'LogToolStripMenuItem
        '
        Me.LogToolStripMenuItem.Name = "LogToolStripMenuItem"
        Me.LogToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.LogToolStripMenuItem.Text = "Log"
        '
        'ConfigurarToolStripMenuItem
        '
        Me.ConfigurarToolStripMenuItem.Name = "ConfigurarToolStripMenuItem"
        Me.ConfigurarToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.ConfigurarToolStripMenuItem.Text = "Configurar"
        '
        'CerrarSesionToolStripMenuItem
        '
        Me.CerrarSesionToolStripMenuItem.Name = "CerrarSesionToolStripMenuItem"
        Me.CerrarSesionToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.CerrarSesionToolStripMenuItem.Text = "Cerrar Sesion"
        '
        'ComunicacionesToolStripMenuItem
        '
        Me.ComunicacionesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ModbusToolStripMenuItem, Me.PushToolStripMenuItem})
        Me.ComunicacionesToolStripMenuItem.Name = "ComunicacionesToolStripMenuItem"
        Me.ComunicacionesToolStripMenuItem.Size = New System.Drawing.Size(108, 20)
        Me.ComunicacionesToolStripMenuItem.Text = "Comunicaciones"
        '
        'ModbusToolStripMenuItem
        '
        Me.ModbusToolStripMenuItem.Name = "ModbusToolStripMenuItem"
        Me.ModbusToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.ModbusToolStripMenuItem.Text = "Modbus"
        '
        'PushToolStripMenuItem
        '
        Me.PushToolStripMenuItem.Name = "PushToolStripMenuItem"
        Me.PushToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.PushToolStripMenuItem.Text = "Push"
        '
        'MnuEnergia
        '
        Me.MnuEnergia.Name = "MnuEnergia"
        Me.MnuEnergia.Size = New System.Drawing.Size(58, 20)
        Me.MnuEnergia.Text = "Energia"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MnuMeteo, Me.MnuCentrales})
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(95, 20)
        Me.AboutToolStripMenuItem.Text = "Configuracion"
        '
        'MnuMeteo
        '
        Me.MnuMeteo.Name = "MnuMeteo"
        Me.MnuMeteo.Size = New System.Drawing.Size(187, 22)
        Me.MnuMeteo.Text = "Configuracion Meteo"
        '
        'MnuCentrales
        '
        Me.MnuCentrales.Name = "MnuCentrales"
        Me.MnuCentrales.Size = New System.Drawing.Size(187, 22)
        Me.MnuCentrales.Text = "Centrales"
        '
        'mnuAcercaDe
        '
        Me.mnuAcercaDe.Name = "mnuAcercaDe"
        Me.mnuAcercaDe.Size = New System.Drawing.Size(72, 20)
        Me.mnuAcercaDe.Text = "Acerca De"
        '
        'TxtCom
        '
        Me.TxtCom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TxtCom.Location = New System.Drawing.Point(6, 6)
        Me.TxtCom.Multiline = True
        Me.TxtCom.Name = "TxtCom"
        Me.TxtCom.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtCom.Size = New System.Drawing.Size(556, 250)
        Me.TxtCom.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabCom)
        Me.TabControl1.Controls.Add(Me.TabAlarma)
        Me.TabControl1.Location = New System.Drawing.Point(0, 88)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(576, 288)
        Me.TabControl1.TabIndex = 5
        '
        'TabCom
        '
        Me.TabCom.Controls.Add(Me.TxtCom)
        Me.TabCom.Location = New System.Drawing.Point(4, 22)
        Me.TabCom.Name = "TabCom"
        Me.TabCom.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCom.Size = New System.Drawing.Size(568, 262)
        Me.TabCom.TabIndex = 0
        Me.TabCom.Text = "Comunicaciones"
        Me.TabCom.UseVisualStyleBackColor = True
        '
        'TabAlarma
        '
        Me.TabAlarma.Controls.Add(Me.TxtAlarmas)
        Me.TabAlarma.Location = New System.Drawing.Point(4, 22)
        Me.TabAlarma.Name = "TabAlarma"
        Me.TabAlarma.Padding = New System.Windows.Forms.Padding(3)
        Me.TabAlarma.Size = New System.Drawing.Size(568, 262)
        Me.TabAlarma.TabIndex = 1
        Me.TabAlarma.Text = "Alarmas"
        Me.TabAlarma.UseVisualStyleBackColor = True
        '
        'TxtAlarmas
        '
        Me.TxtAlarmas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TxtAlarmas.Location = New System.Drawing.Point(7, 6)
        Me.TxtAlarmas.Multiline = True
        Me.TxtAlarmas.Name = "TxtAlarmas"
        Me.TxtAlarmas.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtAlarmas.Size = New System.Drawing.Size(504, 250)
        Me.TxtAlarmas.TabIndex = 1
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.PictureBox1.Image = My.Resources.Resources.Logo_Pequeño
        Me.PictureBox1.Location = New System.Drawing.Point(443, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(133, 70)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 4
        Me.PictureBox1.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.ClientSize = New System.Drawing.Size(576, 379)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.LblIp)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "GaldaRo Server"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabCom.ResumeLayout(False)
        Me.TabCom.PerformLayout()
        Me.TabAlarma.ResumeLayout(False)
        Me.TabAlarma.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents LblIp As System.Windows.Forms.Label
    Friend WithEvents TimServer As System.Windows.Forms.Timer
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ArchivoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ComunicacionesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModbusToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents LogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuEnergia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TxtCom As TextBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabCom As TabPage
    Friend WithEvents TabAlarma As TabPage
    Friend WithEvents TxtAlarmas As TextBox
    Friend WithEvents ConfigurarToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CerrarSesionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PushToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MnuMeteo As ToolStripMenuItem
    Friend WithEvents MnuCentrales As ToolStripMenuItem
    Friend WithEvents mnuAcercaDe As ToolStripMenuItem
End Class
