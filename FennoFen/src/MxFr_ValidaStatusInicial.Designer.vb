<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MxFr_ValidaStatusInicial
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents imgIconos As System.Windows.Forms.ImageList
    Friend WithEvents CtmMenuError As System.Windows.Forms.ContextMenu
    Friend WithEvents mnitmSalir As System.Windows.Forms.MenuItem
    Friend WithEvents ni_conexion As System.Windows.Forms.NotifyIcon

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_ValidaStatusInicial))
        Me.imgIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.CtmMenuError = New System.Windows.Forms.ContextMenu
        Me.mnitmSalir = New System.Windows.Forms.MenuItem
        Me.ni_conexion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Nf_Plug = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SuspendLayout()
        '
        'imgIconos
        '
        Me.imgIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgIconos.ImageStream = CType(resources.GetObject("imgIconos.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'CtmMenuError
        '
        Me.CtmMenuError.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnitmSalir})
        '
        'mnitmSalir
        '
        Me.mnitmSalir.Index = 0
        Me.mnitmSalir.Text = "Salir"
        '
        'ni_conexion
        '
        Me.ni_conexion.ContextMenu = Me.CtmMenuError
        Me.ni_conexion.Icon = CType(resources.GetObject("ni_conexion.Icon"), System.Drawing.Icon)
        Me.ni_conexion.Text = "BioSign Buscando Conexión"
        Me.ni_conexion.Visible = True
        '
        'Nf_Plug
        '
        Me.Nf_Plug.ContextMenu = Me.CtmMenuError
        Me.Nf_Plug.Icon = CType(resources.GetObject("Nf_Plug.Icon"), System.Drawing.Icon)
        Me.Nf_Plug.Text = "Lector Biométrico Desconectado"
        Me.Nf_Plug.Visible = True
        '
        'MxFr_ValidaStatusInicial
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(32, 192)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "MxFr_ValidaStatusInicial"
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.Text = "MxFr_ValidarStatus"
        Me.TransparencyKey = System.Drawing.Color.Transparent
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents Nf_Plug As System.Windows.Forms.NotifyIcon
End Class
