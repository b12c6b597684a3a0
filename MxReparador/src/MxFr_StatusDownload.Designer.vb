Partial Public Class MxFr_StatusDownload
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    'Reemplazar a Dispose para limpiar la lista de componentes.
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
    'Se puede modificar utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Friend WithEvents pbStatusDownload As System.Windows.Forms.ProgressBar
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents pbCerrar As System.Windows.Forms.PictureBox
    Friend WithEvents lnkDescarga As System.Windows.Forms.LinkLabel
    Friend WithEvents lbldescarga As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_StatusDownload))
        Me.pbStatusDownload = New System.Windows.Forms.ProgressBar
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblEstado = New System.Windows.Forms.Label
        Me.pbCerrar = New System.Windows.Forms.PictureBox
        Me.lnkDescarga = New System.Windows.Forms.LinkLabel
        Me.lbldescarga = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pbStatusDownload
        '
        Me.pbStatusDownload.Location = New System.Drawing.Point(4, 64)
        Me.pbStatusDownload.Name = "pbStatusDownload"
        Me.pbStatusDownload.Size = New System.Drawing.Size(140, 16)
        Me.pbStatusDownload.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(8, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Estado"
        '
        'lblEstado
        '
        Me.lblEstado.BackColor = System.Drawing.Color.Transparent
        Me.lblEstado.Font = New System.Drawing.Font("Tahoma", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEstado.Location = New System.Drawing.Point(48, 88)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(96, 16)
        Me.lblEstado.TabIndex = 10
        Me.lblEstado.Text = ".."
        '
        'pbCerrar
        '
        Me.pbCerrar.Image = CType(resources.GetObject("pbCerrar.Image"), System.Drawing.Image)
        Me.pbCerrar.Location = New System.Drawing.Point(128, 8)
        Me.pbCerrar.Name = "pbCerrar"
        Me.pbCerrar.Size = New System.Drawing.Size(16, 16)
        Me.pbCerrar.TabIndex = 12
        Me.pbCerrar.TabStop = False
        '
        'lnkDescarga
        '
        Me.lnkDescarga.BackColor = System.Drawing.Color.Transparent
        Me.lnkDescarga.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnkDescarga.LinkColor = System.Drawing.Color.Black
        Me.lnkDescarga.Location = New System.Drawing.Point(32, 120)
        Me.lnkDescarga.Name = "lnkDescarga"
        Me.lnkDescarga.Size = New System.Drawing.Size(88, 16)
        Me.lnkDescarga.TabIndex = 13
        Me.lnkDescarga.TabStop = True
        Me.lnkDescarga.Text = "[DESCARGAR]"
        Me.lnkDescarga.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbldescarga
        '
        Me.lbldescarga.BackColor = System.Drawing.Color.Transparent
        Me.lbldescarga.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbldescarga.Location = New System.Drawing.Point(32, 16)
        Me.lbldescarga.Name = "lbldescarga"
        Me.lbldescarga.Size = New System.Drawing.Size(100, 16)
        Me.lbldescarga.TabIndex = 9
        Me.lbldescarga.Text = "Descargue la BD"
        '
        'MxFr_StatusDownload
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(152, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.lnkDescarga)
        Me.Controls.Add(Me.pbCerrar)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblEstado)
        Me.Controls.Add(Me.lbldescarga)
        Me.Controls.Add(Me.pbStatusDownload)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "MxFr_StatusDownload"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
