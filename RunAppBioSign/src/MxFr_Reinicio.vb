Partial Public Class MxFr_Reinicio

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private NombreAplicacion As String = "FennoFen"
    Private ExecInstall As String

    Private Sub MxFr_Reinicio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The relaunch path comes from this helper's own startup folder.
        ExecInstall = IO.Path.Combine(DirWork, "FennoFen.exe")
        Me.Visible = False
        TmrGrafico = New Timers.Timer
        TmrGrafico.Interval = 300
        ' The tray icon is shown here, on the form's thread, which Mono needs to hide it again;
        ' the ticks only change its picture.
        ni_conexion.Visible = True
        TmrGrafico.Start()
        ' Load blocks here until the restart ends; the timer's Elapsed runs on pool threads, so
        ' the tray icon keeps animating meanwhile.
        ForzarCierre(NombreAplicacion, ExecInstall)
        TmrGrafico.Stop()
        ni_conexion.Visible = False
        ' Must be set before Close, or the Closing handler cancels it. The close is queued until
        ' Load has returned: Mono's Application.Run shows the form after Load and fails on a
        ' form already closed.
        Salir = True
        Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))

    End Sub
    Private [Iterator] As Long = 0
    Private WithEvents TmrGrafico As Timers.Timer

    Private Sub tmrGrafico_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TmrGrafico.Elapsed
        ' Wraps back to the first frame after the last one.
        If [Iterator] = ImgListPcs.Images.Count Then
            [Iterator] = 0
        End If
        Dim ImgIcono As New Bitmap(ImgListPcs.Images(CInt([Iterator])).Width, ImgListPcs.Images(CInt([Iterator])).Height)
        Dim GraIcono As Graphics = Graphics.FromImage(ImgIcono)
        GraIcono.InterpolationMode = Drawing2D.InterpolationMode.High
        GraIcono.DrawImage(ImgListPcs.Images(CInt([Iterator])), 0, 0, ImgListPcs.Images(CInt([Iterator])).Width, ImgListPcs.Images(CInt([Iterator])).Height)
        GraIcono.Flush()
        ni_conexion.Icon = System.Drawing.Icon.FromHandle(ImgIcono.GetHicon)
        [Iterator] += 1
    End Sub

    Private Sub mniSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniSalir.Click
        Salir = True
        Me.Close()
        System.Windows.Forms.Application.Exit()
    End Sub
    Private Salir As Boolean = False
    ''' <summary>
    ''' Any close not preceded by setting Salir is cancelled, so the form stays open.
    ''' </summary>
    Private Sub MxFr_Reinicio_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Not Salir Then
            e.Cancel = True
        End If
    End Sub

End Class
