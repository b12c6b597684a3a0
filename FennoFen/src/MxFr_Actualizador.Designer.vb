Partial Public Class MxFr_Actualizador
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
    Friend WithEvents lnkbtnActualiza As System.Windows.Forms.LinkLabel
    Friend WithEvents pibCerrar As System.Windows.Forms.PictureBox
    Friend WithEvents ilIconos As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_Actualizador))
        Me.lnkbtnActualiza = New System.Windows.Forms.LinkLabel()
        Me.pibCerrar = New System.Windows.Forms.PictureBox()
        Me.ilIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'lnkbtnActualiza
        '
        Me.lnkbtnActualiza.BackColor = System.Drawing.Color.Transparent
        Me.lnkbtnActualiza.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkbtnActualiza.Location = New System.Drawing.Point(0, 48)
        Me.lnkbtnActualiza.Name = "lnkbtnActualiza"
        Me.lnkbtnActualiza.Size = New System.Drawing.Size(144, 88)
        Me.lnkbtnActualiza.TabIndex = 2
        Me.lnkbtnActualiza.TabStop = True
        Me.lnkbtnActualiza.Text = "Usted Posee una Instalacion Pendiente, si desea Actualizar haga Click"
        Me.lnkbtnActualiza.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pibCerrar
        '
        Me.pibCerrar.BackColor = System.Drawing.Color.Transparent
        Me.pibCerrar.Image = CType(resources.GetObject("pibCerrar.Image"), System.Drawing.Image)
        Me.pibCerrar.Location = New System.Drawing.Point(128, 8)
        Me.pibCerrar.Name = "pibCerrar"
        Me.pibCerrar.Size = New System.Drawing.Size(16, 16)
        Me.pibCerrar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pibCerrar.TabIndex = 3
        Me.pibCerrar.TabStop = False
        '
        'ilIconos
        '
        Me.ilIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilIconos.ImageStream = CType(resources.GetObject("ilIconos.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'MxFr_Actualizador
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(152, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.pibCerrar)
        Me.Controls.Add(Me.lnkbtnActualiza)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "MxFr_Actualizador"
        Me.ShowInTaskbar = False
        Me.Text = "Actualizador"
        Me.ResumeLayout(False)

    End Sub

End Class
