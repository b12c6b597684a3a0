<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MxFr_ValidarStatus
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
    Friend WithEvents ni_conexion As System.Windows.Forms.NotifyIcon
    Friend WithEvents imgIconos As System.Windows.Forms.ImageList
    Friend WithEvents cmInicio As System.Windows.Forms.ContextMenu
    Friend WithEvents mniSalir As System.Windows.Forms.MenuItem

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_ValidarStatus))
        Me.ni_conexion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmInicio = New System.Windows.Forms.ContextMenu
        Me.mniSalir = New System.Windows.Forms.MenuItem
        Me.imgIconos = New System.Windows.Forms.ImageList(Me.components)
        '
        'ni_conexion
        '
        Me.ni_conexion.ContextMenu = Me.cmInicio
        Me.ni_conexion.Icon = CType(resources.GetObject("ni_conexion.Icon"), System.Drawing.Icon)
        Me.ni_conexion.Text = "Iniciando Conexión con BioSign"
        Me.ni_conexion.Visible = True
        '
        'cmInicio
        '
        Me.cmInicio.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mniSalir})
        '
        'mniSalir
        '
        Me.mniSalir.Index = 0
        Me.mniSalir.Text = "Salir                     "
        '
        'imgIconos
        '
        Me.imgIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imgIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.imgIconos.ImageStream = CType(resources.GetObject("imgIconos.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'MxFr_ValidarStatus
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "MxFr_ValidarStatus"
        Me.Opacity = 0
        Me.ShowInTaskbar = False
        Me.Text = "MxFr_ValidarStatus"
        Me.TransparencyKey = System.Drawing.Color.Transparent
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized

    End Sub
    Private WithEvents tmrValidador As System.Timers.Timer
    Private WithEvents tmrGrafico As System.Timers.Timer
End Class
