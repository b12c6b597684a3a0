Partial Class MxFr_MarcacionesDiarias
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
    Friend WithEvents dtgMarcaciones As System.Windows.Forms.DataGrid
    Friend WithEvents pbExportar As System.Windows.Forms.PictureBox
    Friend WithEvents ptbApagate As System.Windows.Forms.PictureBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_MarcacionesDiarias))
        Me.dtgMarcaciones = New System.Windows.Forms.DataGrid
        Me.pbExportar = New System.Windows.Forms.PictureBox
        Me.ptbApagate = New System.Windows.Forms.PictureBox
        CType(Me.dtgMarcaciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dtgMarcaciones
        '
        Me.dtgMarcaciones.BackgroundColor = System.Drawing.Color.White
        Me.dtgMarcaciones.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.dtgMarcaciones.CaptionBackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.dtgMarcaciones.CaptionForeColor = System.Drawing.SystemColors.ControlText
        Me.dtgMarcaciones.CaptionVisible = False
        Me.dtgMarcaciones.DataMember = ""
        Me.dtgMarcaciones.FlatMode = True
        Me.dtgMarcaciones.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtgMarcaciones.HeaderBackColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.dtgMarcaciones.HeaderFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtgMarcaciones.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dtgMarcaciones.Location = New System.Drawing.Point(5, 90)
        Me.dtgMarcaciones.Name = "dtgMarcaciones"
        Me.dtgMarcaciones.ReadOnly = True
        Me.dtgMarcaciones.Size = New System.Drawing.Size(979, 240)
        Me.dtgMarcaciones.TabIndex = 0
        '
        'pbExportar
        '
        Me.pbExportar.BackColor = System.Drawing.Color.White
        Me.pbExportar.Image = CType(resources.GetObject("pbExportar.Image"), System.Drawing.Image)
        Me.pbExportar.Location = New System.Drawing.Point(912, 16)
        Me.pbExportar.Name = "pbExportar"
        Me.pbExportar.Size = New System.Drawing.Size(40, 32)
        Me.pbExportar.TabIndex = 1
        Me.pbExportar.TabStop = False
        '
        'ptbApagate
        '
        Me.ptbApagate.BackColor = System.Drawing.Color.Transparent
        Me.ptbApagate.Image = CType(resources.GetObject("ptbApagate.Image"), System.Drawing.Image)
        Me.ptbApagate.Location = New System.Drawing.Point(960, 16)
        Me.ptbApagate.Name = "ptbApagate"
        Me.ptbApagate.Size = New System.Drawing.Size(24, 32)
        Me.ptbApagate.TabIndex = 20
        Me.ptbApagate.TabStop = False
        '
        'MxFr_MarcacionesDiarias
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(994, 339)
        Me.ControlBox = False
        Me.Controls.Add(Me.ptbApagate)
        Me.Controls.Add(Me.pbExportar)
        Me.Controls.Add(Me.dtgMarcaciones)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MxFr_MarcacionesDiarias"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Marcaciones Diarias"
        Me.TopMost = True
        CType(Me.dtgMarcaciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
