Partial Class MxFr_IngresaRut
#Region "Código generado por el Diseñador de Windows Forms "
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents txtrut As System.Windows.Forms.TextBox
    Friend WithEvents lblMsgerror As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtClave As System.Windows.Forms.TextBox
    Friend WithEvents lblClave As System.Windows.Forms.Label
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_IngresaRut))
        Me.txtrut = New System.Windows.Forms.TextBox
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.lblMsgerror = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblClave = New System.Windows.Forms.Label
        Me.txtClave = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'txtrut
        '
        Me.txtrut.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtrut.Location = New System.Drawing.Point(80, 56)
        Me.txtrut.MaxLength = 16
        Me.txtrut.Name = "txtrut"
        Me.txtrut.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.txtrut.Size = New System.Drawing.Size(128, 22)
        Me.txtrut.TabIndex = 1
        Me.txtrut.Text = ""
        '
        'btnAceptar
        '
        Me.btnAceptar.BackgroundImage = CType(resources.GetObject("btnAceptar.BackgroundImage"), System.Drawing.Image)
        Me.btnAceptar.Location = New System.Drawing.Point(48, 136)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(88, 28)
        Me.btnAceptar.TabIndex = 3
        '
        'btnCancelar
        '
        Me.btnCancelar.BackgroundImage = CType(resources.GetObject("btnCancelar.BackgroundImage"), System.Drawing.Image)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(168, 136)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(88, 28)
        Me.btnCancelar.TabIndex = 4
        '
        'lblMsgerror
        '
        Me.lblMsgerror.BackColor = System.Drawing.Color.Transparent
        Me.lblMsgerror.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsgerror.ForeColor = System.Drawing.Color.Red
        Me.lblMsgerror.Location = New System.Drawing.Point(32, 32)
        Me.lblMsgerror.Name = "lblMsgerror"
        Me.lblMsgerror.Size = New System.Drawing.Size(264, 16)
        Me.lblMsgerror.TabIndex = 4
        Me.lblMsgerror.Text = "Persona no reconocida en la base"
        Me.lblMsgerror.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Rut:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(216, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "(Sin puntos ni guion)"
        '
        'lblClave
        '
        Me.lblClave.BackColor = System.Drawing.Color.Transparent
        Me.lblClave.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblClave.Location = New System.Drawing.Point(32, 88)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.Size = New System.Drawing.Size(48, 16)
        Me.lblClave.TabIndex = 8
        Me.lblClave.Text = "Clave:"
        Me.lblClave.Visible = False
        '
        'txtClave
        '
        Me.txtClave.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClave.Location = New System.Drawing.Point(80, 88)
        Me.txtClave.MaxLength = 16
        Me.txtClave.Name = "txtClave"
        Me.txtClave.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtClave.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.txtClave.Size = New System.Drawing.Size(128, 22)
        Me.txtClave.TabIndex = 2
        Me.txtClave.Text = ""
        Me.txtClave.Visible = False
        '
        'MxFr_IngresaRut
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(337, 182)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.lblClave)
        Me.Controls.Add(Me.txtClave)
        Me.Controls.Add(Me.txtrut)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblMsgerror)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MxFr_IngresaRut"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = ".:: BioSign ::. - Validacion de Rut"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
