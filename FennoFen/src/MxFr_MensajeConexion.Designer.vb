Partial Class MxFr_MensajeConexion
	Inherits System.Windows.Forms.Form
#Region " Código generado por el Diseñador de Windows Forms "
	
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
	
	'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
	'Puede modificarse usando el Diseñador de Windows Forms.
	'No lo modifique con el editor de código.
    Friend WithEvents PbPc As System.Windows.Forms.PictureBox
    Friend WithEvents btnAceptar As System.Windows.Forms.Button
    Friend WithEvents ImgListBotons As System.Windows.Forms.ImageList
    Friend WithEvents lblTituHuellas As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_MensajeConexion))
        Me.PbPc = New System.Windows.Forms.PictureBox
        Me.btnAceptar = New System.Windows.Forms.Button
        Me.ImgListBotons = New System.Windows.Forms.ImageList(Me.components)
        Me.lblTituHuellas = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'PbPc
        '
        Me.PbPc.BackColor = System.Drawing.Color.Transparent
        Me.PbPc.BackgroundImage = CType(resources.GetObject("PbPc.BackgroundImage"), System.Drawing.Image)
        Me.PbPc.Image = CType(resources.GetObject("PbPc.Image"), System.Drawing.Image)
        Me.PbPc.Location = New System.Drawing.Point(16, 24)
        Me.PbPc.Name = "PbPc"
        Me.PbPc.Size = New System.Drawing.Size(144, 152)
        Me.PbPc.TabIndex = 2
        Me.PbPc.TabStop = False
        '
        'btnAceptar
        '
        Me.btnAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAceptar.Image = CType(resources.GetObject("btnAceptar.Image"), System.Drawing.Image)
        Me.btnAceptar.Location = New System.Drawing.Point(248, 136)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(136, 43)
        Me.btnAceptar.TabIndex = 4
        '
        'ImgListBotons
        '
        Me.ImgListBotons.ImageSize = New System.Drawing.Size(136, 43)
        Me.ImgListBotons.ImageStream = CType(resources.GetObject("ImgListBotons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListBotons.TransparentColor = System.Drawing.Color.Transparent
        '
        'lblTituHuellas
        '
        Me.lblTituHuellas.BackColor = System.Drawing.Color.Transparent
        Me.lblTituHuellas.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTituHuellas.Location = New System.Drawing.Point(168, 56)
        Me.lblTituHuellas.Name = "lblTituHuellas"
        Me.lblTituHuellas.Size = New System.Drawing.Size(344, 48)
        Me.lblTituHuellas.TabIndex = 7
        Me.lblTituHuellas.Text = "Existe un Problema con su Conexion a Internet, debido  a que no podemos encontrar" & _
            " la Hora"
        '
        'MxFr_MensajeConexion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(504, 206)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTituHuellas)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.PbPc)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MinimizeBox = False
        Me.Name = "MxFr_MensajeConexion"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Error"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
