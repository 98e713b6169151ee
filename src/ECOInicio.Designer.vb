<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ECOInicio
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LSector = New System.Windows.Forms.Label()
        Me.CSector = New System.Windows.Forms.ComboBox()
        Me.LEmail = New System.Windows.Forms.Label()
        Me.TEmail = New System.Windows.Forms.TextBox()
        Me.LContrasenna = New System.Windows.Forms.Label()
        Me.TContrasenna = New System.Windows.Forms.TextBox()
        Me.LCif = New System.Windows.Forms.Label()
        Me.TCif = New System.Windows.Forms.TextBox()
        Me.LDenominacion = New System.Windows.Forms.Label()
        Me.TDenominacion = New System.Windows.Forms.TextBox()
        Me.LLocalidad = New System.Windows.Forms.Label()
        Me.TLocalidad = New System.Windows.Forms.TextBox()
        Me.Registrar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LSector
        '
        Me.LSector.Location = New System.Drawing.Point(12, 15)
        Me.LSector.Size = New System.Drawing.Size(110, 20)
        Me.LSector.Text = "Sector:"
        '
        'CSector
        '
        Me.CSector.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CSector.Location = New System.Drawing.Point(128, 12)
        Me.CSector.Size = New System.Drawing.Size(200, 21)
        Me.CSector.TabIndex = 0
        '
        'LEmail
        '
        Me.LEmail.Location = New System.Drawing.Point(12, 45)
        Me.LEmail.Size = New System.Drawing.Size(110, 20)
        Me.LEmail.Text = "Email:"
        '
        'TEmail
        '
        Me.TEmail.Location = New System.Drawing.Point(128, 42)
        Me.TEmail.Size = New System.Drawing.Size(200, 20)
        Me.TEmail.TabIndex = 1
        '
        'LContrasenna
        '
        Me.LContrasenna.Location = New System.Drawing.Point(12, 75)
        Me.LContrasenna.Size = New System.Drawing.Size(110, 20)
        Me.LContrasenna.Text = "Contraseña:"
        '
        'TContrasenna
        '
        Me.TContrasenna.Location = New System.Drawing.Point(128, 72)
        Me.TContrasenna.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TContrasenna.Size = New System.Drawing.Size(200, 20)
        Me.TContrasenna.TabIndex = 2
        '
        'LCif
        '
        Me.LCif.Location = New System.Drawing.Point(12, 105)
        Me.LCif.Size = New System.Drawing.Size(110, 20)
        Me.LCif.Text = "CIF:"
        '
        'TCif
        '
        Me.TCif.Location = New System.Drawing.Point(128, 102)
        Me.TCif.Size = New System.Drawing.Size(200, 20)
        Me.TCif.TabIndex = 3
        '
        'LDenominacion
        '
        Me.LDenominacion.Location = New System.Drawing.Point(12, 135)
        Me.LDenominacion.Size = New System.Drawing.Size(110, 20)
        Me.LDenominacion.Text = "Denominación fiscal:"
        '
        'TDenominacion
        '
        Me.TDenominacion.Location = New System.Drawing.Point(128, 132)
        Me.TDenominacion.Size = New System.Drawing.Size(200, 20)
        Me.TDenominacion.TabIndex = 4
        '
        'LLocalidad
        '
        Me.LLocalidad.Location = New System.Drawing.Point(12, 165)
        Me.LLocalidad.Size = New System.Drawing.Size(110, 20)
        Me.LLocalidad.Text = "Localidad:"
        '
        'TLocalidad
        '
        Me.TLocalidad.Location = New System.Drawing.Point(128, 162)
        Me.TLocalidad.Size = New System.Drawing.Size(200, 20)
        Me.TLocalidad.TabIndex = 5
        '
        'Registrar
        '
        Me.Registrar.Location = New System.Drawing.Point(128, 195)
        Me.Registrar.Size = New System.Drawing.Size(200, 30)
        Me.Registrar.TabIndex = 6
        Me.Registrar.Text = "Registrar comercio"
        '
        'ECOInicio
        '
        Me.AcceptButton = Me.Registrar
        Me.ClientSize = New System.Drawing.Size(342, 240)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LSector, Me.CSector, Me.LEmail, Me.TEmail, Me.LContrasenna, Me.TContrasenna, Me.LCif, Me.TCif, Me.LDenominacion, Me.TDenominacion, Me.LLocalidad, Me.TLocalidad, Me.Registrar})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ECOInicio"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Registro del comercio"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LSector As System.Windows.Forms.Label
    Friend WithEvents CSector As System.Windows.Forms.ComboBox
    Friend WithEvents LEmail As System.Windows.Forms.Label
    Friend WithEvents TEmail As System.Windows.Forms.TextBox
    Friend WithEvents LContrasenna As System.Windows.Forms.Label
    Friend WithEvents TContrasenna As System.Windows.Forms.TextBox
    Friend WithEvents LCif As System.Windows.Forms.Label
    Friend WithEvents TCif As System.Windows.Forms.TextBox
    Friend WithEvents LDenominacion As System.Windows.Forms.Label
    Friend WithEvents TDenominacion As System.Windows.Forms.TextBox
    Friend WithEvents LLocalidad As System.Windows.Forms.Label
    Friend WithEvents TLocalidad As System.Windows.Forms.TextBox
    Friend WithEvents Registrar As System.Windows.Forms.Button

End Class
