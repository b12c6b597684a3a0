' Runs as a hidden, fully transparent form at startup that waits until the server date can be
' read, and animates a tray icon meanwhile. Two System.Timers timers drive it, and both are
' marshalled onto the form's thread. The icon timer cycles frames from imgIconos into ni_conexion,
' or shows Nf_Plug while PassCliente is Nothing. The validation timer polls TraerFechaServidor
' until it returns a non-default date, then stores the server time in shared globals, runs
' Sincronizar and closes the form. The form refuses to close until Salir is set, which only a
' successful check or the exit menu do.
Imports Mx_Def_Generales
Imports System.Timers
Imports MxStdBioSign
Imports MxUpdateBioSign.MxFc_Update
Imports System.Windows.Forms


Public Class MxFr_ValidaStatusInicial
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'El Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.

#End Region
    'Variables 
    Public Password As String = ""
    Public confXML As String = ""
    Public Id_Punto As Long = 0

    ''' <summary>
    ''' Index of the next imgIconos frame, wrapped back to 0 in TMR_Icono_Elapsed once it reaches or
    ''' passes the image count.
    ''' </summary>
    Private Iterator As Integer = 0
    Public Fecha_Server As DateTime = Nothing
    ''' <summary>
    ''' Close guard read by the Closing handler; any close attempt is cancelled while this stays
    ''' False.
    ''' </summary>
    Private Salir As Boolean = False
    Public bStatus As Boolean = False
    'Lapsos
    Private Lapso_Hora As Double = 500
    Private Lapso_Icono As Double = 500

#Region "Componentes"
    Private WithEvents TMR_Validador2 As System.Timers.Timer
    Private WithEvents TMR_Icono As System.Timers.Timer

#End Region

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Hides the form, copies the global client password and point number into fields, then starts
    ''' both timers; Opacity 0 keeps the form invisible even if it gets shown.
    ''' </summary>
    Private Sub MxFr_ValidarStatus_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = False
        Password = PassCliente
        Id_Punto = NumPunto
        TMR_Icono = New Timers.Timer
        TMR_Validador2 = New Timers.Timer
        ' Mono's forms are not safe from pool threads: the timers tick on this form's thread.
        TMR_Icono.SynchronizingObject = Me
        TMR_Validador2.SynchronizingObject = Me


        ' Icon animation starts before the validation timer, so the tray shows activity before the
        ' first server check 500 ms later.
        TMR_Icono.Interval = Lapso_Icono
        TMR_Icono.Start()
        TimerHora_On()
        Me.Opacity = 0
    End Sub

    Private Function TimerHora_On()
        TMR_Validador2.Interval = Lapso_Hora
        TMR_Validador2.Start()
    End Function

    ''' <summary>
    ''' Close disposes the timer, so it cannot be restarted afterwards; this is reached only on a
    ''' successful check or on exit.
    ''' </summary>
    Private Function TimerHora_Off()
        TMR_Validador2.Stop()
        TMR_Validador2.Close()
    End Function

    ''' <summary>
    ''' The animated icon runs only while PassCliente is set; otherwise Nf_Plug is shown in its
    ''' place.
    ''' </summary>
    Private Sub TMR_Icono_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TMR_Icono.Elapsed
        If PassCliente IsNot Nothing Then
            If Iterator >= imgIconos.Images.Count Then
                Iterator = 0
            End If
            Dim bm As Bitmap = New Bitmap(imgIconos.Images.Item(Iterator).Width, imgIconos.Images.Item(Iterator).Height)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.InterpolationMode = Drawing2D.InterpolationMode.High
            g.DrawImage(imgIconos.Images.Item(Iterator), 0, 0, imgIconos.Images.Item(Iterator).Width, imgIconos.Images.Item(Iterator).Height)
            g.Flush()
            ' GetHicon creates an unmanaged handle that the Icon from FromHandle does not own, so
            ' the icon is cloned into ni_conexion and the raw handle destroyed on Windows. The
            ' previous tray icon is disposed only after the new one is assigned, so the tray never
            ' holds a disposed icon.
            Dim hIcono As IntPtr = bm.GetHicon()
            Dim icoTemp As Icon = System.Drawing.Icon.FromHandle(hIcono)
            Dim icoAnterior As Icon = ni_conexion.Icon
            ni_conexion.Icon = CType(icoTemp.Clone(), Icon)
            icoTemp.Dispose()
            ' DestroyIcon is Windows' own (user32); Mono has no such entry point.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcono)
            If icoAnterior IsNot Nothing Then icoAnterior.Dispose()
            g.Dispose()
            bm.Dispose()
            ni_conexion.Visible = True
            Nf_Plug.Visible = False
            Iterator += 1
        Else
            ni_conexion.Visible = False
            Nf_Plug.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Setting Salir first lets the Closing handler accept the close that Application.Exit
    ''' triggers.
    ''' </summary>
    Private Sub mnitmSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnitmSalir.Click
        ni_conexion.Visible = False
        Nf_Plug.Visible = False
        Salir = True
        TimerHora_Off()
        Application.Exit()
    End Sub

    ''' <summary>
    ''' SHOWDIALOGSYNC is set to 1 in the config file for the length of the three MxCl_Procesos
    ''' calls and reset to 0 afterwards; if one of them throws, the reset is skipped and the
    ''' exception reaches the caller's Catch.
    ''' </summary>
    Private Sub Sincronizar()
        Dim oConfXML As MxCL_ConfXML
        oConfXML = New MxCL_ConfXML(Mx_Def_Generales.FileConf)
        oConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")
        Dim oProExeAutentia As MxCl_Procesos

        oProExeAutentia = New MxCl_Procesos()
        oProExeAutentia.Sincronizar()
        oProExeAutentia.ActualizarTolerancia()
        oProExeAutentia.LeerFechaHoraReinicio()
        oProExeAutentia = Nothing
        oConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
    End Sub

    ''' <summary>
    ''' On a permitted close, the icon timer is stopped and disposed and both tray icons are hidden,
    ''' so none stays behind after exit.
    ''' </summary>
    Private Sub MxFr_ValidarStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Salir = False Then
            e.Cancel = True
        Else
            TMR_Icono.Stop()
            TMR_Icono.Close()
            ni_conexion.Visible = False
            Nf_Plug.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The timer is stopped on entry so no tick queues up while the server call runs, and each
    ''' failure path restarts it. The local bStatus hides the field of the same name.
    ''' </summary>
    Private Sub TMR_Validador2_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TMR_Validador2.Elapsed
        Dim bStatus As Boolean = False
        Dim MenError As String = ""

        'Despliega estatus de conexión con colores
        Password = PassCliente
        Dim objUpdatePHP As New MxUpdateBioSign.MxFc_Update(Id_Punto, Password)
        'Se deshabilita validaciones
        TMR_Validador2.Stop()
        Try
            If PassCliente IsNot Nothing Then

                Fecha_Server = objUpdatePHP.TraerFechaServidor(confXML)

                If IsDate(Fecha_Server) Then
                    ' A DateTime equal to Nothing is the type's default value and counts as no
                    ' date received, so polling resumes.
                    If Fecha_Server = Nothing Then
                        bStatus = False
                        'Se rehabilita el servicio
                        TMR_Validador2.Start()
                    Else
                        oProcesos = New MxCl_Procesos

                        ' The validation timer is shut down for good, the server time and the
                        ' TickCount at which it was read go into globals, synchronisation runs,
                        ' and the form closes with Salir set.
                        bStatus = True
                        TimerHora_Off()
                        FechaHoraServer = bStatus
                        FechaHoraInicioApp = Fecha_Server
                        TiempoMsSysOp = Environment.TickCount
                        Sincronizar()
                        Salir = True
                        Me.Close()
                    End If
                Else
                    bStatus = False
                    'Se rehabilita el servicio
                    TMR_Validador2.Start()
                End If
                objUpdatePHP = Nothing
            Else
                TMR_Validador2.Start()
            End If
        Catch ex As Exception
            ' bStatus becomes True only once the success path is reached, so an exception from
            ' Sincronizar or Close does not restart polling, while an earlier one, such as from
            ' the server call, does.
            If Not bStatus Then TMR_Validador2.Start()
        End Try
        
    End Sub
End Class
