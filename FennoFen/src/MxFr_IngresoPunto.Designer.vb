Partial Class MxFr_IngresoPunto
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents LabelTitulo As System.Windows.Forms.Label
    Friend WithEvents TextBoxPunto As System.Windows.Forms.TextBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents btnCancelar As System.Windows.Forms.Button
    Friend WithEvents PanelDatos As System.Windows.Forms.Panel
    Friend WithEvents LabelError As System.Windows.Forms.Label
    Friend WithEvents LabelConectado As System.Windows.Forms.Label
    Friend WithEvents LabelNumero As System.Windows.Forms.Label
    Friend WithEvents ImageListPaneles As System.Windows.Forms.ImageList
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_IngresoPunto))
        Me.PanelDatos = New System.Windows.Forms.Panel
        Me.LabelError = New System.Windows.Forms.Label
        Me.LabelConectado = New System.Windows.Forms.Label
        Me.btnCancelar = New System.Windows.Forms.Button
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.TextBoxPunto = New System.Windows.Forms.TextBox
        Me.LabelNumero = New System.Windows.Forms.Label
        Me.LabelTitulo = New System.Windows.Forms.Label
        Me.ImageListPaneles = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelDatos.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelDatos
        '
        Me.PanelDatos.BackColor = System.Drawing.Color.White
        Me.PanelDatos.Controls.Add(Me.LabelError)
        Me.PanelDatos.Controls.Add(Me.LabelConectado)
        Me.PanelDatos.Controls.Add(Me.btnCancelar)
        Me.PanelDatos.Controls.Add(Me.btnAceptar)
        Me.PanelDatos.Controls.Add(Me.TextBoxPunto)
        Me.PanelDatos.Controls.Add(Me.LabelNumero)
        Me.PanelDatos.Controls.Add(Me.LabelTitulo)
        Me.PanelDatos.Location = New System.Drawing.Point(0, 0)
        Me.PanelDatos.Name = "PanelDatos"
        Me.PanelDatos.Size = New System.Drawing.Size(330, 168)
        Me.PanelDatos.TabIndex = 1
        '
        'LabelError
        '
        Me.LabelError.BackColor = System.Drawing.Color.Transparent
        Me.LabelError.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelError.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelError.Location = New System.Drawing.Point(8, 96)
        Me.LabelError.Name = "LabelError"
        Me.LabelError.Size = New System.Drawing.Size(296, 16)
        Me.LabelError.TabIndex = 12
        Me.LabelError.Text = "ERROR - EL PUNTO INVALIDO, REINTENTE"
        Me.LabelError.Visible = False
        '
        'LabelConectado
        '
        Me.LabelConectado.BackColor = System.Drawing.Color.Transparent
        Me.LabelConectado.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelConectado.Location = New System.Drawing.Point(8, 72)
        Me.LabelConectado.Name = "LabelConectado"
        Me.LabelConectado.Size = New System.Drawing.Size(272, 16)
        Me.LabelConectado.TabIndex = 11
        Me.LabelConectado.Text = "Lector de Huella Conectado Correctamente"
        '
        'btnCancelar
        '
        Me.btnCancelar.BackgroundImage = CType(resources.GetObject("btnCancelar.BackgroundImage"), System.Drawing.Image)
        Me.btnCancelar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(184, 120)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(80, 28)
        Me.btnCancelar.TabIndex = 10
        '
        'btnAceptar
        '
        Me.btnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAceptar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.Location = New System.Drawing.Point(32, 120)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(80, 28)
        Me.btnAceptar.TabIndex = 9
        '
        'TextBoxPunto
        '
        Me.TextBoxPunto.Location = New System.Drawing.Point(136, 38)
        Me.TextBoxPunto.MaxLength = 10
        Me.TextBoxPunto.Name = "TextBoxPunto"
        Me.TextBoxPunto.TabIndex = 8
        Me.TextBoxPunto.Text = ""
        '
        'LabelNumero
        '
        Me.LabelNumero.BackColor = System.Drawing.Color.Transparent
        Me.LabelNumero.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumero.Location = New System.Drawing.Point(8, 40)
        Me.LabelNumero.Name = "LabelNumero"
        Me.LabelNumero.Size = New System.Drawing.Size(128, 16)
        Me.LabelNumero.TabIndex = 7
        Me.LabelNumero.Text = "Número del Punto    :"
        '
        'LabelTitulo
        '
        Me.LabelTitulo.BackColor = System.Drawing.Color.Transparent
        Me.LabelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTitulo.Location = New System.Drawing.Point(8, 8)
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.Size = New System.Drawing.Size(184, 16)
        Me.LabelTitulo.TabIndex = 6
        Me.LabelTitulo.Text = "Ingrese los Datos"
        '
        'ImageListPaneles
        '
        Me.ImageListPaneles.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me.ImageListPaneles.ImageSize = New System.Drawing.Size(256, 180)
        Me.ImageListPaneles.TransparentColor = System.Drawing.Color.Transparent
        '
        'MxFr_IngresoPunto
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(328, 162)
        Me.Controls.Add(Me.PanelDatos)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MxFr_IngresoPunto"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Inicio del Sistema"
        Me.TopMost = True
        Me.PanelDatos.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
