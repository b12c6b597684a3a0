Partial Class MxFr_Reinicio
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            ' Mono's NotifyIcon(container) does not join the container: the tray icon is disposed here.
            ni_conexion.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ni_conexion As System.Windows.Forms.NotifyIcon
    Friend WithEvents ImgListPcs As System.Windows.Forms.ImageList
    Friend WithEvents cmInicio As System.Windows.Forms.ContextMenu
    Friend WithEvents mniSalir As System.Windows.Forms.MenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_Reinicio))
        Me.ni_conexion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ImgListPcs = New System.Windows.Forms.ImageList(Me.components)
        Me.cmInicio = New System.Windows.Forms.ContextMenu
        Me.mniSalir = New System.Windows.Forms.MenuItem
        '
        'ni_conexion
        '
        Me.ni_conexion.ContextMenu = Me.cmInicio
        Me.ni_conexion.Icon = CType(resources.GetObject("ni_conexion.Icon"), System.Drawing.Icon)
        Me.ni_conexion.Text = "Reiniciando BioSign"
        '
        'ImgListPcs
        '
        Me.ImgListPcs.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgListPcs.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgListPcs.ImageStream = CType(resources.GetObject("ImgListPcs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListPcs.TransparentColor = System.Drawing.Color.Transparent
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
        'MxFr_Reinicio
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(111, 46)
        Me.Name = "MxFr_Reinicio"
        Me.ShowInTaskbar = False
        Me.Text = "Form1"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized

    End Sub

End Class
