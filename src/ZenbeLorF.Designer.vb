<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZenbeLorF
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZenbeLorF))
        Me.CMSImpresiones = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ReanudarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CancelarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BorrarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReporteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpcionesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApagarTodasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReiniciarTodasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EncenderTodasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApagarMonitoresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EncenderMonitoresToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Salir = New System.Windows.Forms.Button()
        Me.Activar = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.CMSImpresiones.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CMSImpresiones
        '
        Me.CMSImpresiones.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReanudarToolStripMenuItem, Me.CancelarToolStripMenuItem, Me.BorrarToolStripMenuItem, Me.ReporteToolStripMenuItem})
        Me.CMSImpresiones.Name = "CMSImpresiones"
        resources.ApplyResources(Me.CMSImpresiones, "CMSImpresiones")
        '
        'ReanudarToolStripMenuItem
        '
        Me.ReanudarToolStripMenuItem.Name = "ReanudarToolStripMenuItem"
        resources.ApplyResources(Me.ReanudarToolStripMenuItem, "ReanudarToolStripMenuItem")
        '
        'CancelarToolStripMenuItem
        '
        Me.CancelarToolStripMenuItem.Name = "CancelarToolStripMenuItem"
        resources.ApplyResources(Me.CancelarToolStripMenuItem, "CancelarToolStripMenuItem")
        '
        'BorrarToolStripMenuItem
        '
        Me.BorrarToolStripMenuItem.Name = "BorrarToolStripMenuItem"
        resources.ApplyResources(Me.BorrarToolStripMenuItem, "BorrarToolStripMenuItem")
        '
        'ReporteToolStripMenuItem
        '
        Me.ReporteToolStripMenuItem.Name = "ReporteToolStripMenuItem"
        resources.ApplyResources(Me.ReporteToolStripMenuItem, "ReporteToolStripMenuItem")
        '
        'OpcionesToolStripMenuItem
        '
        Me.OpcionesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ApagarTodasToolStripMenuItem, Me.ReiniciarTodasToolStripMenuItem, Me.EncenderTodasToolStripMenuItem, Me.ApagarMonitoresToolStripMenuItem, Me.EncenderMonitoresToolStripMenuItem})
        Me.OpcionesToolStripMenuItem.Name = "OpcionesToolStripMenuItem"
        resources.ApplyResources(Me.OpcionesToolStripMenuItem, "OpcionesToolStripMenuItem")
        '
        'ApagarTodasToolStripMenuItem
        '
        Me.ApagarTodasToolStripMenuItem.Name = "ApagarTodasToolStripMenuItem"
        resources.ApplyResources(Me.ApagarTodasToolStripMenuItem, "ApagarTodasToolStripMenuItem")
        '
        'ReiniciarTodasToolStripMenuItem
        '
        Me.ReiniciarTodasToolStripMenuItem.Name = "ReiniciarTodasToolStripMenuItem"
        resources.ApplyResources(Me.ReiniciarTodasToolStripMenuItem, "ReiniciarTodasToolStripMenuItem")
        '
        'EncenderTodasToolStripMenuItem
        '
        Me.EncenderTodasToolStripMenuItem.Name = "EncenderTodasToolStripMenuItem"
        resources.ApplyResources(Me.EncenderTodasToolStripMenuItem, "EncenderTodasToolStripMenuItem")
        '
        'ApagarMonitoresToolStripMenuItem
        '
        Me.ApagarMonitoresToolStripMenuItem.Name = "ApagarMonitoresToolStripMenuItem"
        resources.ApplyResources(Me.ApagarMonitoresToolStripMenuItem, "ApagarMonitoresToolStripMenuItem")
        '
        'EncenderMonitoresToolStripMenuItem
        '
        Me.EncenderMonitoresToolStripMenuItem.Name = "EncenderMonitoresToolStripMenuItem"
        resources.ApplyResources(Me.EncenderMonitoresToolStripMenuItem, "EncenderMonitoresToolStripMenuItem")
        '
        'NotifyIcon1
        '
        resources.ApplyResources(Me.NotifyIcon1, "NotifyIcon1")
        '
        'Salir
        '
        Me.Salir.BackColor = System.Drawing.Color.Transparent
        Me.Salir.BackgroundImage = Global.ZenbeLor.My.Resources.Resources.Cancelar
        resources.ApplyResources(Me.Salir, "Salir")
        Me.Salir.ForeColor = System.Drawing.Color.Black
        Me.Salir.Name = "Salir"
        Me.Salir.UseVisualStyleBackColor = False
        '
        'Activar
        '
        Me.Activar.BackColor = System.Drawing.Color.Transparent
        Me.Activar.BackgroundImage = Global.ZenbeLor.My.Resources.Resources.boton_cuadrado_verde
        resources.ApplyResources(Me.Activar, "Activar")
        Me.Activar.ForeColor = System.Drawing.Color.White
        Me.Activar.Name = "Activar"
        Me.Activar.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'ZenbeLorF
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ControlBox = False
        Me.Controls.Add(Me.Salir)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Activar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ZenbeLorF"
        Me.ShowIcon = False
        Me.TopMost = True
        Me.CMSImpresiones.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpcionesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApagarTodasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReiniciarTodasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EncenderTodasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApagarMonitoresToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EncenderMonitoresToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CMSImpresiones As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ReanudarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CancelarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BorrarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReporteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents Activar As System.Windows.Forms.Button
    Friend WithEvents Salir As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

End Class
