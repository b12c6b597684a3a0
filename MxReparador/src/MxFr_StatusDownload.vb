Partial Public Class MxFr_StatusDownload

    ''' <summary>
    ''' When True, Descarga closes the form as soon as the download and repair finish, instead of
    ''' re-enabling the link for another run.
    ''' </summary>
    Public Secuencia_Aplicacion As Boolean = False
    ''' <summary>
    ''' When True, Load starts Timer_Visualizacion, so the download begins by itself about one
    ''' second after the form loads, without a click on lnkDescarga.
    ''' </summary>
    Public Silecioso As Boolean = False
    ''' <summary>
    ''' Stays True for the whole time Descarga runs, so pbCerrar_Click ignores clicks until the
    ''' process returns.
    ''' </summary>
    Public Proceso_Activado As Boolean = False

    ''' <summary>
    ''' The interval is 1000 ms; it only starts in silent mode, and its handler stops it before
    ''' doing any work, so it fires once.
    ''' </summary>
    Private WithEvents Timer_Visualizacion As New Timers.Timer(1000)

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()

    End Sub

    Private Sub MxFr_StatusDownload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Lect_ConfFileXml As New MxStdBioSign.MxCL_ConfXML(MxVar_Entorno.FileConf)
        Lect_ConfFileXml.EscribirLog(MxVar_Entorno.DirLog, "Reparador Form Dialog", 1)

        ' Puts the form in the bottom-right corner of the working area: a 1920x1040 area and a
        ' 300x120 form give left 1620 and top 920.
        Me.SetBounds(Screen.GetWorkingArea(Me).Width - Me.Width, Screen.GetWorkingArea(Me).Height - Me.Height, Me.Width, Me.Height)
        pbStatusDownload.Minimum = 0

        If Me.Silecioso Then
            ' The download touches this form's controls, so Elapsed is raised on its thread.
            Timer_Visualizacion.SynchronizingObject = Me
            Timer_Visualizacion.Start()
        End If

    End Sub

    Private Sub pbCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCerrar.Click
        If Not Me.Proceso_Activado Then
            Me.Close()
        End If
    End Sub

    Private Sub pbCerrar_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCerrar.MouseHover
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub pbCerrar_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbCerrar.MouseLeave
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub lnkDescarga_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDescarga.LinkClicked
        Descarga()
    End Sub

    ''' <summary>
    ''' Runs the repair synchronously on the calling thread and passes it the progress bar, status
    ''' label and log. Hiding the link before the call and showing it again afterwards keeps a
    ''' second run from starting through the link.
    ''' </summary>
    Sub Descarga()
        lbldescarga.Text = "Descargando..."
        lnkDescarga.Visible = False
        Dim Instancia_Log As New MxCl_Log(MxVar_Entorno.Varx_CarpetaLog)
        Instancia_Log.EscribirLog("-", 1)
        Instancia_Log.EscribirLog("Iniciando Proceso de Descarga y Reparacion. ", 1)

        ' Set before the repair starts and cleared after it returns, so the close button is
        ' blocked only while the repair runs.
        Proceso_Activado = True
        Dim Proceso As New MxCl_Procesos()
        Proceso.Proceso_ReparacionBaseDatosServer(pbStatusDownload, lblEstado, Instancia_Log)
        Proceso = Nothing

        Instancia_Log.EscribirLog("Fin Proceso de Descarga y Reparacion. ", 1)
        Instancia_Log.EscribirLog("-", 1)


        Proceso_Activado = False
        lnkDescarga.Visible = True
        lbldescarga.Text = "Descargue la BD"
        If Me.Secuencia_Aplicacion Then
            Me.Close()
        End If
    End Sub


    ''' <summary>
    ''' Every path that returns gives True. When a second process with the same name is found, the
    ''' method starts the RunAppBioSign launcher and End stops this process. If the launch throws,
    ''' it logs the error and returns True. If the process lookup fails, the check is skipped.
    ''' </summary>
    Public Function ProcesoUnico(ByVal FileConf As String) As Boolean
        Dim Procesos() As Process
        Dim Flag_ProcesoUnico As Boolean = True
        Dim Error_Control As Boolean

        Dim ProcesoID As Long


        Dim Lect_Conf_FileXml As New MxStdBioSign.MxCL_ConfXML(FileConf) 'Se intancia el objeto

        Try

            ProcesoID = System.Diagnostics.Process.GetCurrentProcess.Id
            Procesos = MxStdBioSign.ProcesosPorNombre(System.Diagnostics.Process.GetCurrentProcess.ProcessName)


        Catch
            ' With the lookup failed, Procesos is never read and the method falls through to
            ' return True.
            Error_Control = True
        End Try


        If Not Error_Control Then
            Try
                ' The list includes this process, so any count above one means another instance is
                ' running.
                If Procesos.Length > 1 Then

                    Try

                        Flag_ProcesoUnico = False

                        Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "------------------------------------------------------", 1)
                        Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "Se detecto que la aplicacion se ha intentado iniciar por mas de una vez", 1)
                        Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "Se procedera a iniciar el Runapp " & Date.Now, 1)

                        Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "------------------------------------------------------", 1)

                        ' Wait is False, so Shell returns at once and End then stops this process
                        ' while the launcher keeps running.
                        Shell("""" & IO.Path.Combine(MxVar_Entorno.DirWork, "RunAppBioSign.exe") & """ -Run", AppWinStyle.MinimizedFocus, False)
                        End
                    Catch ex As Exception
                        Flag_ProcesoUnico = True
                        Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "------------------------------------------------------", 1)
                        Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "Error en el reinicio de la aplicacion " & Date.Now, 1)
                        Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "------------------------------------------------------", 1)
                    End Try


                End If

            Catch ex As Exception
                ' The user is told to end the other instances by hand, then the error is logged
                ' and End stops the program.
                MsgBox("No fue posible terminar el funcionamiento de las otras instalancias abiertas de BioSign" & Chr(13) & _
                "Por favor termine la aplicación BioSign a través del administrador de tareas." & Chr(13) & _
                "El programa no puede iniciase hasta que esten cerradas todas las otras instanacias abiertas.", MsgBoxStyle.Critical, "Error al cerrar otras instalancias de BioSign")
                Lect_Conf_FileXml.EscribirLog(MxVar_Entorno.DirLog, "No fue posible terminar el funcionamiento de las otras instalancias abiertas de BioSign", 1)
                End
            End Try
        End If

        Lect_Conf_FileXml = Nothing
        Return (Flag_ProcesoUnico)

    End Function

    Private Sub Timer_Visualizacion_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer_Visualizacion.Elapsed
        ' Stopping first keeps the next tick from starting a second download, and disabling
        ' pbCerrar removes the close control in silent mode.
        Timer_Visualizacion.Stop()
        pbCerrar.Enabled = False
        Descarga()


    End Sub
End Class
Public Class MxCl_Seguridad

 

End Class
