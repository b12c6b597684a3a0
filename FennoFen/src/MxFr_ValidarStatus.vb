' Runs as a hidden, transparent form that polls the server date every 5 seconds while animating
' the ni_conexion tray icon every 250 ms, with both timers marshalled onto the form's thread. When
' a non-default date arrives, it stores the server time and tick count in shared globals, adjusts
' the SHOWDIALOGSYNC config flag and closes itself. Closing is cancelled unless Salir was set,
' either by that success or by the Salir menu item. The server call uses the public Password and
' Id_Punto fields, which keep their defaults unless the caller sets them.
Imports MxStdBioSign.MxCL_ConfXML

Imports Mx_Def_Generales
Imports Sgn_Funciones
Imports System.Timers

Public Class MxFr_ValidarStatus
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'El Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.

#End Region
    'Variables 
    Public Id_Punto As Long = 0
    Public Password As String = ""
    Public Fecha_Server As DateTime = Nothing
    Public confXML As String = ""
    Public bStatus As Boolean = False

    'Lapsos
    Private lapso_reloj As Double = 5000

    'Variable para cambio de imagen al mismo
    Private Iterator As Integer = 0
    Private Salir As Boolean = False
    ''' <summary>
    ''' Handle given to the tray icon on the previous tick, kept so it is destroyed only after a
    ''' newer icon has replaced it.
    ''' </summary>
    Private hIconoAnterior As IntPtr = IntPtr.Zero

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

#Region "Componentes"
#End Region


    ''' <summary>
    ''' Both timers are created at load, while the form itself stays hidden with Opacity 0.
    ''' </summary>
    Private Sub MxFr_ValidarStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        tmrValidador = New Timers.Timer
        tmrGrafico = New Timers.Timer
        ' Mono's forms are not safe from pool threads: the timers tick on this form's thread.
        tmrValidador.SynchronizingObject = Me
        tmrGrafico.SynchronizingObject = Me

        tmrGrafico.Interval = 250
        tmrGrafico.Start()

        iniciar_timer()
        Me.Opacity = 0
    End Sub

    Private Function iniciar_timer()
        tmrValidador.Interval = lapso_reloj
        tmrValidador.Start()
    End Function

    Private Function apagar_timer()
        tmrValidador.Stop()
        tmrValidador.Close()
    End Function

    ''' <summary>
    ''' The timer keeps running during the server call and no exception is caught here; a missing or
    ''' default date just waits for the next 5-second tick.
    ''' </summary>
    Private Sub tmrValidador_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrValidador.Elapsed
        Dim bStatus As Boolean = False
        Dim MenError As String = ""

        'Despliega estatus de conexión con colores
        Dim objUpdatePHP As New MxUpdateBioSign.MxFc_Update(Id_Punto, Password)
        Fecha_Server = objUpdatePHP.TraerFechaServidor(confXML)

        If IsDate(Fecha_Server) Then
            ' The default DateTime value means no date was received.
            If Fecha_Server = Nothing Then
                bStatus = False
            Else

                bStatus = True
                ' apagar_timer disposes tmrValidador, so polling ends for good after success.
                apagar_timer()
                FechaHoraServer = bStatus
                FechaHoraInicioApp = Fecha_Server
                TiempoMsSysOp = Environment.TickCount
                Sincronizar()
                Salir = True
                Me.Close()
            End If
        Else
            bStatus = False
        End If
        objUpdatePHP = Nothing
    End Sub

    ''' <summary>
    ''' Reads SHOWDIALOGSYNC, writes 1, then writes 1 again if the stored value was 1 and 0
    ''' otherwise; for example, a stored 0 goes 0, 1, 0, while a stored 1 stays 1.
    ''' </summary>
    Private Sub Sincronizar()
        Dim iApagar As Long
        Dim oConfXML As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        iApagar = oConfXML.ExtraerValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC")

        oConfXML.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "1")
        If iApagar = 1 Then
            oConfXML.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "1")
        Else
            oConfXML.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "0")
        End If
    End Sub

    Private Sub tmrGrafico_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrGrafico.Elapsed

        ' The frame index wraps when it equals the image count, so frames play 0, 1, ..., Count-1
        ' and then 0 again.
        If Iterator = imgIconos.Images.Count Then
            Iterator = 0
        End If
        Dim bm As Bitmap = New Bitmap(imgIconos.Images.Item(Iterator).Width, imgIconos.Images.Item(Iterator).Height)
        Dim g As Graphics = Graphics.FromImage(bm)
        g.InterpolationMode = Drawing2D.InterpolationMode.High
        g.DrawImage(imgIconos.Images.Item(Iterator), 0, 0, imgIconos.Images.Item(Iterator).Width, imgIconos.Images.Item(Iterator).Height)
        g.Flush()
        Dim hIcono As IntPtr = bm.GetHicon()
        ' FromHandle does not take ownership of hIcono, so this handle must live on while the tray
        ' shows it; the previous tick's handle is destroyed instead, on Windows only.
        ni_conexion.Icon = System.Drawing.Icon.FromHandle(hIcono)
        ' DestroyIcon is Windows' own (user32); Mono has no such entry point.
        If hIconoAnterior <> IntPtr.Zero And Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIconoAnterior)
        hIconoAnterior = hIcono
        g.Dispose()
        bm.Dispose()
        ni_conexion.Visible = True
        Iterator += 1
    End Sub

    ''' <summary>
    ''' Salir is set before Close so the Closing handler lets the form close.
    ''' </summary>
    Private Sub mniSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mniSalir.Click
        Salir = True
        apagar_timer()
        Me.Close()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Any close not preceded by Salir = True is cancelled, including attempts by the user.
    ''' </summary>
    Private Sub MxFr_ValidarStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Salir = False Then
            e.Cancel = True
        End If
    End Sub
End Class
