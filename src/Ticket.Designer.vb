<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Ticket
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TUsuario = New System.Windows.Forms.TextBox()
        Me.Usuario = New System.Windows.Forms.Label()
        Me.PictureSPool = New System.Windows.Forms.PictureBox()
        Me.Imprimir = New System.Windows.Forms.Button()
        Me.Enviar = New System.Windows.Forms.Button()
        CType(Me.PictureSPool, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TUsuario
        '
        Me.TUsuario.Location = New System.Drawing.Point(128, 97)
        Me.TUsuario.Name = "TUsuario"
        Me.TUsuario.Size = New System.Drawing.Size(100, 20)
        Me.TUsuario.TabIndex = 4
        Me.TUsuario.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Usuario
        '
        Me.Usuario.AutoSize = True
        Me.Usuario.Location = New System.Drawing.Point(76, 100)
        Me.Usuario.Name = "Usuario"
        Me.Usuario.Size = New System.Drawing.Size(52, 13)
        Me.Usuario.TabIndex = 5
        Me.Usuario.Text = "Usuario1:"
        '
        'PictureSPool
        '
        Me.PictureSPool.BackColor = System.Drawing.Color.White
        Me.PictureSPool.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureSPool.Location = New System.Drawing.Point(5, 123)
        Me.PictureSPool.Name = "PictureSPool"
        Me.PictureSPool.Size = New System.Drawing.Size(223, 339)
        Me.PictureSPool.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureSPool.TabIndex = 3
        Me.PictureSPool.TabStop = False
        '
        'Imprimir
        '
        Me.Imprimir.BackColor = System.Drawing.Color.Transparent
        Me.Imprimir.BackgroundImage = Global.ZenbeLor.My.Resources.Resources.imprimir
        Me.Imprimir.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Imprimir.Location = New System.Drawing.Point(12, 9)
        Me.Imprimir.Name = "Imprimir"
        Me.Imprimir.Size = New System.Drawing.Size(80, 82)
        Me.Imprimir.TabIndex = 2
        Me.Imprimir.UseVisualStyleBackColor = False
        '
        'Enviar
        '
        Me.Enviar.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(8, Byte), Integer))
        Me.Enviar.BackgroundImage = Global.ZenbeLor.My.Resources.Resources.zenbelor
        Me.Enviar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Enviar.Location = New System.Drawing.Point(141, 9)
        Me.Enviar.Name = "Enviar"
        Me.Enviar.Size = New System.Drawing.Size(80, 82)
        Me.Enviar.TabIndex = 1
        Me.Enviar.UseVisualStyleBackColor = False
        '
        'Ticket
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(233, 467)
        Me.Controls.Add(Me.Usuario)
        Me.Controls.Add(Me.TUsuario)
        Me.Controls.Add(Me.PictureSPool)
        Me.Controls.Add(Me.Imprimir)
        Me.Controls.Add(Me.Enviar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Ticket"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ticket"
        Me.TopMost = True
        CType(Me.PictureSPool, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Enviar As System.Windows.Forms.Button
    Friend WithEvents Imprimir As System.Windows.Forms.Button
    Friend WithEvents PictureSPool As System.Windows.Forms.PictureBox
    Friend WithEvents TUsuario As System.Windows.Forms.TextBox
    Friend WithEvents Usuario As System.Windows.Forms.Label
End Class
