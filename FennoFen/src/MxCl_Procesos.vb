Imports System.Data.OleDb

''' <summary>
''' Runs the periodic maintenance cycle. One timer fires every configured number of seconds and runs
''' ten steps in a fixed order. Each step sits in its own Try, so a failure is logged and the next
''' step still runs. A second timer hides the update window 20 seconds after it is shown. Both
''' timers raise their events through the hidden update form.
''' </summary>
Public Class MxCl_Procesos

    ''' <summary>
    ''' Obtenemos y liberamos los procesos que calendarizamos 
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents TimerProceso As System.Timers.Timer

    ''' <summary>
    ''' Instancia del formulario actualizador
    ''' </summary>
    ''' <remarks></remarks>
    Public WithEvents frmActualizador As MxFr_Actualizador = New MxFr_Actualizador

    ''' <summary>
    ''' Objeto para el manejo de tiempo de apagado del actualizador
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents TimerApagadoActualizador As System.Timers.Timer = New System.Timers.Timer(20000)

    ''' <summary>
    ''' Constante con la cual se valida si se sigue enviando actualizacion
    ''' </summary>
    ''' <remarks></remarks>
    Private Const SegApagadoActualizador As Long = 20

    ''' <summary>
    ''' Bandera para la compactación de la BD
    ''' </summary>
    ''' <remarks></remarks>
    Public bCompactar As Boolean = False

    ''' <summary>
    ''' Contiene el constructor de la clase proceso
    ''' La cual se encargara de adminstrar los procesos que 
    ''' estarán corriendo paralelamente en MIBIOSIGN
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The first interval comes from MX18_P7 in seconds, converted to milliseconds. With the
        ' default of 600 seconds this gives 600000 ms, and each cycle reads the value again in
        ' TimerProceso_Elapsed.
        Me.TimerProceso = New System.Timers.Timer(SegundosparaSincronizar() * 1000)
        ' Showing and then hiding the form makes its window handle exist. Invoke through
        ' SynchronizingObject and the Handle calls in the topmost helpers need that handle.
        Me.frmActualizador.Show()
        Me.frmActualizador.Hide()
        ' Mono's forms are not safe from pool threads: the timers tick on the notice's thread.
        Me.TimerProceso.SynchronizingObject = Me.frmActualizador
        Me.TimerApagadoActualizador.SynchronizingObject = Me.frmActualizador
    End Sub

    '-------------------------------------------------------------------------
    '#########################ADMINISTRA PROCESOS
    '-------------------------------------------------------------------------

    Private URLPagina As String = "/WebService/MxWs_LogFile.asmx"
   
    ''' <summary>
    ''' Each of these paths is appended to a host taken from HttpColeccion to build a web service
    ''' URL.
    ''' </summary>
    Private URLPagina_borra_reg As String = "/WebService/MxWs_BorraRegistros.asmx"

    Private URLFechas As String = "/WebService/MxWs_ValidadoresFecha.asmx"
    ''' <summary>
    ''' Lower-case "webservice" here, unlike the other paths; the string is used exactly as written.
    ''' </summary>
    Private URLPersonal As String = "/webservice/MxWs_Personal.asmx"


    ''' <summary>
    ''' Starts the cycle timer; the first pass runs one interval later, not immediately.
    ''' </summary>
    Public Sub EncenderTimer()
        Me.TimerProceso.Start()
    End Sub
    Public Sub ApagarTimer()
        Me.TimerProceso.Stop()
    End Sub

    ''' <summary>
    ''' The timer is stopped first so a long cycle cannot overlap with the next one. It is restarted
    ''' near the end of this handler, and the interval is refreshed so a changed MX18_P7 applies
    ''' from the next wait.
    ''' </summary>
    Private Sub TimerProceso_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) _
      Handles TimerProceso.Elapsed
        Me.TimerProceso.Stop()
        Me.TimerProceso.Interval = SegundosparaSincronizar() * 1000
        Dim xConf As MxStdBioSign.MxCL_ConfXML
        Try
            ' xConf is used only for writing error lines to DirLog in the step handlers below.
            xConf = New MxStdBioSign.MxCL_ConfXML(FileConf)
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "TRAMPA1", 1)
        End Try
        Dim xConfig As MxStdBioSign.MxCL_ConfXML
        Dim ANumInstancia As Long
        Dim Wsfechas As MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim URL As String
        Try
            xConfig = New MxStdBioSign.MxCL_ConfXML(FileConf)
            ANumInstancia = 0
            Wsfechas = New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha()
            Wsfechas.Timeout = 5000
            ' Only the first host is asked, because of the Exit For. If that call throws, the
            ' outer Catch skips the instance comparison entirely.
            For Each URL In xConfig.HttpColeccion
                Wsfechas.Url = protocolWsMxBiox & URL & URLFechas
                ANumInstancia = Wsfechas.TraerInstanciaPunto(xConfig.IDPunto, PassCliente)
                Exit For
            Next
            ' When the host list is empty, ANumInstancia stays 0, so any nonzero NumeroInstancia
            ' leads to the shutdown below. A mismatch notifies the server and then asks the
            ' application to exit.
            If NumeroInstancia <> ANumInstancia Then
                xConfig.EscribirLogs("Se cerrara la aplicacion por no coincidir la instancia " & CStr(NumeroInstancia) & " con la instancia registrada " & CStr(ANumInstancia), 1)
                Try
                    Wsfechas.NotificaCierreInstanciaPunto(xConfig.IDPunto, PassCliente, NumeroInstancia)
                Catch ex As Exception
                End Try
                SalidaDeAplicacion = True
                ' Application.Exit returns to this method, so the remaining steps of this handler
                ' still run in this call.
                Application.Exit()
            End If
        Catch ex As Exception
        End Try
        Try
            ' Step order: sync, tolerance, remote log, remote deletion, point time, licence,
            ' forced update, restart date, updater, process dates. ValidaLicencia refreshes
            ' NumPunto from the config file, so steps after it use that value.
            Sincronizar()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 1 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en la sincronización.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try


        Try
            ActualizarTolerancia()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 2 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en la Actualización de Tolererancia.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            DescargaLog()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 3 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en la descarga de Log.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try
        Try
            BorraAsignaciondeTurno()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 4 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en el Borrado de Registros.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            FechaHorasTablaPunto()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 5 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error Envío FechaHoraPunto, actualiza horas en tabla de punto", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try
        Try
            ValidaLicencia()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 6 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en el validador de licencia.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try


        Try
            ForzarActualizacion()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 7 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error el Metodo de Forzado de Actualizacion.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            LeerFechaHoraReinicio()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 8 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en la actualizacion de Control de reinicio.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            Actualizador()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 9 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en el actualizador.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try

        Try
            FechasdeProceso()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error en el Paso 10 de los procesos automaticos", 1)
            xConf.EscribirLog(DirLog, "Error en la subida de fechas de Proceso.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try

        ' The cycle timer is restarted unconditionally. The next cycle is therefore scheduled even
        ' when Actualizador has just opened the update window.
        Me.TimerProceso.Start()
        Try
            xConf = Nothing
            System.GC.Collect()
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "TRAMPA2", 1)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the global FlagForzarUp from the first host that answers without an exception. A host
    ''' that throws sets it False and the loop moves on. When every host fails, it ends False.
    ''' </summary>
    Public Sub ForzarActualizacion()
        Dim FLAG As Boolean = False
        Dim URL As String
        Dim Flag_Update As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha

        Dim xConfig As New MxStdBioSign.MxCL_ConfXML(FileConf)

        For Each URL In xConfig.HttpColeccion
            Try
                Flag_Update.Url = "http://" & URL & URLFechas
                If Flag_Update.GetFozarActualizar(VersionSW, xConfig.VersionUpgrade, NumPunto, PassCliente) = True Then
                    FlagForzarUp = True
                Else
                    FlagForzarUp = False
                End If
                FLAG = True
            Catch ex As Exception
                FLAG = False
                FlagForzarUp = False
            End Try
            If FLAG = True Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes NumPunto from the config file, runs the version check, and then asks the HTTP1 to
    ''' HTTP4 keys in turn until one answer is not "-1". Only an empty answer marks the licence
    ''' invalid, and any exception marks it valid.
    ''' </summary>
    Public Sub ValidaLicencia()
        Dim xConf As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim UpdateLicencia As MxUpdateBioSign.MxFc_Update
        Dim licencia As String
        Dim Contador As Long

        NumPunto = xConf.IDPunto

        Try
            Call ValidaVersion()
            UpdateLicencia = New MxUpdateBioSign.MxFc_Update(NumPunto, PassCliente)
            Contador = 1
            While True
                ' Worked example: HTTP1 returns "-1" and HTTP2 returns a non-empty string, so the
                ' loop stops at Contador 2 and the licence is valid. If all four keys return "-1",
                ' licencia ends as "-1", which is not empty, so LicenciaValida is True.
                licencia = UpdateLicencia.TraerVersionDelServidor(xConf.ExtraerValoresXML(FileConf, "HTTP" & Contador))
                If licencia <> "-1" Then
                    Exit While
                End If
                Contador = Contador + 1
                If Contador > 4 Then
                    Exit While
                End If
            End While

            If licencia = "" Then
                LicenciaValida = False
            Else
                LicenciaValida = True
            End If

        Catch ex As Exception
            LicenciaValida = True
        End Try

        If LicenciaValida = True Then
        End If

    End Sub

    ''' <summary>
    ''' Forwards the point ID, password, software version and TamañoBD to validar_VersionServer,
    ''' which receives the config file path.
    ''' </summary>
    Public Sub ValidaVersion()
        Dim objValidaVersion As MxUpdateBioSign.MxFc_Update
        objValidaVersion = New MxUpdateBioSign.MxFc_Update(NumPunto, PassCliente)
        objValidaVersion.validar_VersionServer(FileConf, NumPunto, PassCliente, VersionSW, TamañoBD)
        objValidaVersion = Nothing
    End Sub

    ''' <summary>
    ''' Downloads any new version first, then compares the running VersionSW with VersionUpgrade
    ''' from the config file. A difference shows the update window, and no difference just restarts
    ''' the cycle timer.
    ''' </summary>
    Private Sub Actualizador()

        Dim xConfXML As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Try
            Call Download_Version()
            If VersionSW <> xConfXML.VersionUpgrade Then
                ' EncenderActualizador also starts the 20-second timer that hides the window again
                ' if the user does nothing.
                Call EncenderActualizador()
                Bandera_IcoActualizador2 = True
                VersionValida = True
            Else
                Me.TimerProceso.Start()
                VersionValida = False
            End If
        Catch eError As Exception
            xConfXML.EscribirLog(DirLog, "-", 1)
            xConfXML.EscribirLog(DirLog, "Error en el modulo de Upgrade de BioSign", 1)
            xConfXML.EscribirLog(DirLog, "Error: " & eError.Message, 1)
            Me.TimerProceso.Start()
        End Try

    End Sub

    ''' <summary>
    ''' Raised by the form when the user closes it. It undoes the topmost state, hides the window,
    ''' resumes the cycle and cancels the pending auto-hide.
    ''' </summary>
    Private Sub frmActualizador_CerrarVentana() Handles frmActualizador.CerrarVentana
        Call MxCL_WinAPI.NoSiempreEncima(Me.frmActualizador.Handle.ToInt32())
        Me.frmActualizador.Hide()
        Me.TimerProceso.Start()
        Me.TimerApagadoActualizador.Stop()
    End Sub

    ''' <summary>
    ''' Fires 20000 ms after EncenderActualizador. The timer keeps the default AutoReset, so
    ''' ApagarActualizador stops it explicitly to avoid repeats.
    ''' </summary>
    Private Sub TimerApagadoActualizador_Elapsed(ByVal sender As Object, _
  ByVal e As System.Timers.ElapsedEventArgs) Handles TimerApagadoActualizador.Elapsed
        Call ApagarActualizador()
    End Sub

    ''' <summary>
    ''' Same sequence as the close handler. It is shared by the auto-hide timer and by
    ''' frmActualizador_Actualizar.
    ''' </summary>
    Private Sub ApagarActualizador()
        Call MxCL_WinAPI.NoSiempreEncima(Me.frmActualizador.Handle.ToInt32())
        Me.frmActualizador.Hide()
        Me.TimerProceso.Start()
        Me.TimerApagadoActualizador.Stop()
    End Sub

    ''' <summary>
    ''' Makes the window visible and topmost, then arms the 20-second auto-hide.
    ''' </summary>
    Public Sub EncenderActualizador()
        Me.frmActualizador.Visible = True
        Call MxCL_WinAPI.SiempreEncima(Me.frmActualizador.Handle.ToInt32())
        Me.TimerApagadoActualizador.Start()
    End Sub

    ''' <summary>
    ''' Same as EncenderActualizador but without the auto-hide, so the window stays until it is
    ''' closed or Actualizar is raised.
    ''' </summary>
    Public Sub EncenderActualizador2()
        Me.frmActualizador.Visible = True
        Call MxCL_WinAPI.SiempreEncima(Me.frmActualizador.Handle.ToInt32())
    End Sub

    ''' <summary>
    ''' Raised by the form to install. The target version comes from NEWVERSION. The file
    ''' DirWork\Update\&lt;ver&gt;\SetupBioSign.bio is copied as Zip\SetupBioSign.zip in the same
    ''' folder and unpacked. InstallClienteBioSign.exe is then moved one level up from Zip, and the
    ''' installer is launched before the application exits.
    ''' </summary>
    Public Sub frmActualizador_Actualizar() Handles frmActualizador.Actualizar
        Dim xConfXML As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim PathInstall As String = ""
        Dim PathCarpetabioSign As String = ""
        Dim PaTzip As String = ""
        Dim VerNewSetup As String
        VerNewSetup = xConfXML.ExtraerValoresXML(FileConf, "NEWVERSION")
        PaTzip = ""
        PathCarpetabioSign = ""
        PathInstall = ""
        ' ApagarActualizador restarts TimerProceso, so the Stop below is needed to keep cycles
        ' from running while files are staged.
        Call ApagarActualizador()
        If VersionSW <> VerNewSetup Then
            Try
                Call TimerProceso.Stop()
                PathInstall = IO.Path.Combine(DirWork, "Update", VerNewSetup, "SetupBioSign.bio")
                PaTzip = IO.Path.Combine(DirWork, "Update", VerNewSetup, "Zip", "SetupBioSign.zip")
                If System.IO.File.Exists(PathInstall) = True Then
                    If System.IO.File.Exists(PaTzip) = True Then
                        System.IO.File.SetAttributes(PaTzip, IO.FileAttributes.Normal)
                        System.IO.File.Delete(PaTzip)
                    End If
                    ' The Zip folder is deleted and recreated, so the copy lands in an empty
                    ' folder.
                    If System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(PaTzip)) = True Then
                        Call Limpiar_Carpeta(System.IO.Path.GetDirectoryName(PaTzip))
                    End If
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(PaTzip))

                    System.IO.File.Copy(PathInstall, PaTzip)

                    PathCarpetabioSign = IO.Path.Combine(DirWork, "Update", VerNewSetup, "InstallClienteBioSign.exe")

                    If System.IO.File.Exists(PaTzip) = True Then
                        ' After extraction the archive is deleted, and the installer is expected
                        ' inside the Zip folder.
                        Call MxFc_Zip.Descomprimir(VerNewSetup, DirWork, False, False)
                        System.IO.File.SetAttributes(PaTzip, IO.FileAttributes.Normal)
                        System.IO.File.Delete(PaTzip)

                        If System.IO.File.Exists(PathCarpetabioSign) = True Then
                            System.IO.File.SetAttributes(PathCarpetabioSign, IO.FileAttributes.Normal)
                            System.IO.File.Delete(PathCarpetabioSign)
                        End If
                        ' This path is built with a literal backslash rather than Path.Combine, so
                        ' it follows the Windows separator.
                        System.IO.File.Copy(System.IO.Path.GetDirectoryName(PaTzip) & "\InstallClienteBioSign.exe", PathCarpetabioSign)
                        System.IO.File.SetAttributes(System.IO.Path.GetDirectoryName(PaTzip) & "\InstallClienteBioSign.exe", IO.FileAttributes.Normal)
                        System.IO.File.Delete(System.IO.Path.GetDirectoryName(PaTzip) & "\InstallClienteBioSign.exe")

                        ' Ejecucion_BioUp ends the application, so nothing after this call runs
                        ' normally.
                        Call Ejecucion_BioUp(PathCarpetabioSign, System.IO.Path.GetDirectoryName(PaTzip), "FennoFen", VerNewSetup)
                    End If

                Else
                    ' Without the .bio file nothing is installed, and both timers resume.
                    Call THoraControl.Start()
                    Call TimerProceso.Start()
                End If
            Catch ex As Exception
                ' Any I/O failure while staging resumes the cycle timer instead of leaving it
                ' stopped.
                Call TimerProceso.Start()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the attributes first so that read-only files can be deleted. Directory.Delete without
    ''' the recursive flag throws when a subfolder remains, and the caller's Catch then handles it.
    ''' </summary>
    Private Sub Limpiar_Carpeta(ByVal DirCarp As String)
        Dim Carpeta As String
        Dim Archivo As String = ""
        Carpeta = DirCarp
        If System.IO.Directory.Exists(Carpeta) = True Then
            For Each Archivo In System.IO.Directory.GetFiles(Carpeta)
                System.IO.File.SetAttributes(Archivo, IO.FileAttributes.Normal)
                System.IO.File.Delete(Archivo)
            Next
            System.IO.Directory.Delete(Carpeta)
        End If
    End Sub

    ''' <summary>
    ''' Launches the installer detached and then exits the application. The function returns no
    ''' value.
    ''' </summary>
    Private Function Ejecucion_BioUp(ByVal pathSoftInstall As String, ByVal pathDirSource As String, ByVal AppBiosign As String, ByVal AppVersion As String)
        Dim nuevoProcess As New Process()

        nuevoProcess.StartInfo.FileName = pathSoftInstall
        nuevoProcess.StartInfo.UseShellExecute = True
        ' Spaces in the source path become * so that it arrives as one argument. For example,
        ' "C:\My Dir\Zip" is passed as "C:\My*Dir\Zip", followed by the application name and the
        ' version.
        nuevoProcess.StartInfo.Arguments = Replace(pathDirSource.Trim, " ", "*") & " " & AppBiosign.Trim & " " & AppVersion.Trim

        nuevoProcess.Start()
        ' Close only releases this Process object; the installer keeps running after this
        ' application exits.
        nuevoProcess.Close()
        nuevoProcess = Nothing
        SalidaDeAplicacion = True
        Application.Exit()
    End Function


    ''' <summary>
    ''' Full synchronization: an instance check, then download, then upload, then a reload of
    ''' fingerprints. Each step uses its own connection, and a failure in one step does not stop the
    ''' next. It is skipped while the mini synchronizer is draining its queue.
    ''' </summary>
    Public Sub Sincronizar()
        Dim ConBD As System.Data.OleDb.OleDbConnection
        Dim ConBD2 As System.Data.OleDb.OleDbConnection
        Dim xConf As New MxStdBioSign.MxCL_ConfXML(FileConf)

        Dim xMxCL_Syn As MxSincronizacion.MxCL_Sincronizacion
        Dim xMxCL_SynFragmentado As MxSincronizacion.MxCl_SincronizacionFragmentada
        If FlagMiniSincronizando = False Then
            ' While this flag is set, the mini synchronizer's timer pass does nothing, so the two
            ' never upload on the same event at once from that side.
            FlagSincronizando = True
            Dim xConfig As MxStdBioSign.MxCL_ConfXML
            Dim ANumInstancia As Long
            Dim Wsfechas As MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
            Dim URL As String
            Try
                xConfig = New MxStdBioSign.MxCL_ConfXML(FileConf)
                ANumInstancia = 0
                Wsfechas = New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha()
                Wsfechas.Timeout = 5000
                For Each URL In xConfig.HttpColeccion
                    Wsfechas.Url = protocolWsMxBiox & URL & URLFechas
                    ANumInstancia = Wsfechas.TraerInstanciaPunto(xConfig.IDPunto, PassCliente)
                    Exit For
                Next
                If NumeroInstancia <> ANumInstancia Then
                    xConfig.EscribirLogs("Se cerrara la aplicacion por no coincidir la instancia " & CStr(NumeroInstancia) & " con la instancia registrada " & CStr(ANumInstancia), 1)
                    Try
                        Wsfechas.NotificaCierreInstanciaPunto(xConfig.IDPunto, PassCliente, NumeroInstancia)
                    Catch ex As Exception
                    End Try
                    SalidaDeAplicacion = True
                    Application.Exit()
                End If
            Catch ex As Exception
            End Try

            'Sincronizacion de bajada
            xMxCL_SynFragmentado = New MxSincronizacion.MxCl_SincronizacionFragmentada(NumPunto, PassCliente)
            ' The download step uses the fragmented synchronization class with its own connection.
            ' The upload step below opens a second connection.
            Try
                ConBD = New System.Data.OleDb.OleDbConnection()
                ConBD.ConnectionString = strCon
                ConBD.Open()
                xMxCL_SynFragmentado.SincronizacionBajada(ConBD, xConf)
                xMxCL_SynFragmentado = Nothing
                ConBD.Close()
                ConBD = Nothing

            Catch ex As Exception
                xConf.EscribirLog(DirLog, "-", 1)
                xConf.EscribirLog(DirLog, "Error en la sincronización de bajada.", 1)
                xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
                FlagSincronizando = False
                xMxCL_Syn = Nothing
                ConBD.Close()
                ConBD = Nothing
            End Try

            'Sincronización de subida
            xMxCL_Syn = New MxSincronizacion.MxCL_Sincronizacion(NumPunto, PassCliente)
            Try
                ConBD2 = New System.Data.OleDb.OleDbConnection()
                ConBD2.ConnectionString = strCon
                ConBD2.Open()
                xMxCL_Syn.SincronizacionSubida(ConBD2, xConf, "")
                xMxCL_Syn = Nothing
                ConBD2.Close()
                ConBD2 = Nothing
            Catch ex As Exception
                xConf.EscribirLog(DirLog, "-", 1)
                xConf.EscribirLog(DirLog, "Error en la sincronización de subida.", 1)
                xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
                FlagSincronizando = False
                xMxCL_Syn = Nothing
                ConBD2.Close()
                ConBD2 = Nothing
            End Try

            Try
                ' Reloads the in-memory fingerprint table so that rows brought by the download are
                ' used.
                LeerHuellasBD()
            Catch ex As Exception
                xConf.EscribirLog(DirLog, "-", 1)
                xConf.EscribirLog(DirLog, "Error en la lectura de huellas de la base de datos local.", 1)
                xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
                FlagSincronizando = False
            End Try

            ' Cleared on every path through this branch, so later mini-sync passes can run.
            FlagSincronizando = False
        Else
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "No se ejecuto la sincronización debido a que", 1)
            xConf.EscribirLog(DirLog, "estaba funcionando el MiniHilo", 1)
        End If
        xConf = Nothing
    End Sub

    ''' <summary>
    ''' Loads every fingerprint row whose FECHAELIMINACION is NULL into a new table. The global
    ''' Huellas is replaced only when LeyendoHuellas is False. Otherwise the new table is discarded
    ''' and the old one stays until the next cycle. Errors show a message box rather than
    ''' propagating.
    ''' </summary>
    Private Sub LeerHuellasBD()
        Try
            'Necesita esto para crear una conexcion a la base de datos
            Dim ConBD As System.Data.OleDb.OleDbConnection
            ConBD = New System.Data.OleDb.OleDbConnection()
            ConBD.ConnectionString = strCon
            ConBD.Open()
            Dim objdatat As New DataTable
            Dim sqlct As String
            Dim objdatdt As OleDbDataAdapter
            Dim objdatavt As DataView

            sqlct = " SELECT mx03_id,MX01_ID,MX03_HUELLA,MX03_IDDEDO  " & _
                    "  FROM   MX03_HUELLA                              " & _
                    "  WHERE  FECHAELIMINACION IS NULL                "

            objdatdt = New OleDbDataAdapter(sqlct, ConBD)
            objdatdt.MissingSchemaAction = MissingSchemaAction.AddWithKey


            objdatdt.Fill(objdatat)

            If LeyendoHuellas = False Then
                Huellas = Nothing
                Huellas = objdatat
            End If
            objdatavt = Nothing
            objdatdt = Nothing
            System.GC.Collect()

        Catch ex As Exception
            MsgBox(ex.Message & " Problema: No se puede abrir la base de datos. El software no funcionara correctamente.", MsgBoxStyle.Critical, "Error de Base de Datos")
        End Try
    End Sub

    ''' <summary>
    ''' Reads MX18_P7 as the cycle length in seconds and accepts it only from 300 to 1800 inclusive.
    ''' For example, 900 gives 900, while 120, 2000, NULL, no rows or a database error all give 600.
    ''' </summary>
    Function SegundosparaSincronizar() As Long
        Dim ConBD As System.Data.OleDb.OleDbConnection
        Dim DT As System.Data.DataTable
        Dim DA As System.Data.OleDb.OleDbDataAdapter
        Dim Cmd2 As String
        Try
            ConBD = New System.Data.OleDb.OleDbConnection()
            ConBD.ConnectionString = strCon
            ConBD.Open()
            DT = New System.Data.DataTable()
            SegundosparaSincronizar = 600
            Cmd2 = " SELECT MX18_P7 FROM MX18_CONFIGURACION "

            DA = New System.Data.OleDb.OleDbDataAdapter(Cmd2, ConBD)
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(DT)
            DA = Nothing
            If DT.Rows.Count > 0 Then
                If Not DT.Rows(0).Item("MX18_P7") Is System.DBNull.Value Then
                    ' The comparisons use the boxed column value through late binding, so a
                    ' non-numeric value throws and the Catch returns 600.
                    If DT.Rows(0).Item("MX18_P7") >= 300 And DT.Rows(0).Item("MX18_P7") <= 1800 Then
                        SegundosparaSincronizar = DT.Rows(0).Item("MX18_P7")
                    End If
                End If
            End If

            'Obtenemos los segundos desde la Base
        Catch ex As Exception
            SegundosparaSincronizar = 600
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the global Tolerancia from the parameter table through MxCl_Parametro on a
    ''' short-lived connection; failures are only logged.
    ''' </summary>
    Public Sub ActualizarTolerancia()
        Try
            Dim ConexionBD As New OleDbConnection(strCon)
            ConexionBD.Open()
            Dim MxPM As New MxCl_Parametro(ConexionBD)
            Tolerancia = MxPM.LeerTolerancia()
            MxPM = Nothing
            ConexionBD.Close()
            ConexionBD = Nothing
        Catch ex As Exception
            Dim xConf As New MxStdBioSign.MxCL_ConfXML(FileConf)
            xConf.EscribirLog(DirLog, "-", 1)
            xConf.EscribirLog(DirLog, "Error al intentar actualizar la tolerancia.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
            xConf = Nothing
        End Try
    End Sub

    '<<<<<<<<<<<<<<<<<<<<<<-------Lecturas--------------->>>>>>>>>>>>>>>>>>>>>>>>

    Public Function CiclosSincronizador(ByRef objConeccion As OleDb.OleDbConnection) As Long
        Dim objdat As OleDb.OleDbDataAdapter
        Dim objdt As DataTable
        Dim sql As String

        ' Returns 0 when the connection is not open, when MX18_CONFIGURACION has no rows, or when
        ' MX18_P9 is NULL. The caller must pass a connection that is already open, since it is not
        ' opened here.
        CiclosSincronizador = 0
        If objConeccion.State = ConnectionState.Open Then
            'Traemos los Ciclos de Sincronización de la tabla MX18_CONFIGURACION
            sql = " Select MX18_P9 FROM MX18_CONFIGURACION "
            objdt = New DataTable
            objdat = New OleDb.OleDbDataAdapter(sql, objConeccion)
            objdat.MissingSchemaAction = MissingSchemaAction.AddWithKey
            objdat.Fill(objdt)
            objdat.Dispose()
            objdat = Nothing
            If objdt.Rows.Count > 0 Then
                If Not IsDBNull(objdt.Rows(0).Item("MX18_P9")) Then
                    CiclosSincronizador = CLng(objdt.Rows(0).Item("MX18_P9"))
                Else
                    CiclosSincronizador = 0
                End If
            End If
            objdt.Dispose()
            objdt = Nothing
        End If
    End Function


    ''' <summary>
    ''' Uploads the local log when a server has requested it. The path is the application base
    ''' directory plus "Log" and "Log.txt". Hosts are tried in order until one reports the request
    ''' flag. That host receives the compressed file and is told to clear the flag.
    ''' </summary>
    Public Sub DescargaLog()
        Dim xConf As MxStdBioSign.MxCL_ConfXML
        Dim URL As String
        Dim PathLog As String
        Dim Path_Log_Comprimido As String
        Dim Archivo As String = ""

        Dim Ws_LogFile As New MxWs_LogFile.MxWs_LogFile


        Path_Log_Comprimido = AppDomain.CurrentDomain.BaseDirectory
        PathLog = Path_Log_Comprimido & "Log" & System.IO.Path.DirectorySeparatorChar & "Log.txt"
        Try
            xConf = New MxStdBioSign.MxCL_ConfXML(FileConf)
            For Each URL In xConf.HttpColeccion
                Ws_LogFile.Url = "http://" & URL & URLPagina
                If System.IO.File.Exists(PathLog) Then
                    If CBool(Ws_LogFile.Lectura_EstadoLog(NumPunto, PassCliente)) = True Then
                        Ws_LogFile.Grabacion_ArchivoLog(NumPunto, PassCliente, MxFc_Zip.ComprimirArchivo(PathLog))
                        Ws_LogFile.Escritura_DesactivoLog(NumPunto, PassCliente)
                        Exit For
                    End If
                Else
                    ' This runs once per host when the file is missing, so several hosts write
                    ' several error lines.
                    xConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
                    xConf.EscribirLog(DirLog, "Error en las funcion de manejo de Log Remoto, no existe archivo log.", 1)
                End If
            Next
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
            xConf.EscribirLog(DirLog, "Error en las funcion de manejo de Log Remoto.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try
        Ws_LogFile = Nothing
        xConf = Nothing
    End Sub

    ''' <summary>
    ''' Only the first host is consulted because of the unconditional Exit For at the end of the
    ''' loop. When it reports a pending request, local records are deleted through MxCl_CompactaBase
    ''' and the server is told the request is done.
    ''' </summary>
    Public Sub BorraAsignaciondeTurno()
        Dim xConf As MxStdBioSign.MxCL_ConfXML
        Dim URL As String
        Dim Path_Zip As String
        Dim Path_Log_Comprimido As String

        Dim Ws_BorrarReg As New MxWs_BorraRegistros.MxWs_BorraRegistros

        Path_Zip = ""
        Path_Log_Comprimido = AppDomain.CurrentDomain.BaseDirectory
        Try
            xConf = New MxStdBioSign.MxCL_ConfXML(FileConf)
            For Each URL In xConf.HttpColeccion
                Ws_BorrarReg.Url = "http://" & URL & URLPagina_borra_reg
                If CBool(Ws_BorrarReg.Lectura_Estado_BorraRegistros(NumPunto, PassCliente)) = True Then
                    Dim B As MxCl_CompactaBase
                    B = New MxCl_CompactaBase
                    B.BorradoRegistros()
                    B = Nothing
                    ' The acknowledgement comes after the deletion. If BorradoRegistros throws,
                    ' the server flag stays set and the request is retried next cycle.
                    Ws_BorrarReg.Escritura_Desactivo_BorraRegistros(NumPunto, PassCliente)
                    Exit For
                End If
                Exit For
            Next
        Catch ex As Exception
            xConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
            xConf.EscribirLog(DirLog, "Error en las funcion de manejo de Borrado de Registros Remoto.", 1)
            xConf.EscribirLog(DirLog, "Error: " & ex.Message, 1)
        End Try
        xConf = Nothing
    End Sub

    ''' <summary>
    ''' Errors from the download are shown in a message box and swallowed, so Actualizador still
    ''' goes on to compare versions.
    ''' </summary>
    Private Sub Download_Version()

        Dim xLiveUp As MxUpdateBioSign.MxFc_Update
        xLiveUp = New MxUpdateBioSign.MxFc_Update(NumPunto, PassCliente)

        Try
            xLiveUp.LiveUpdate(DirWork, FileConf)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the point's last upload, download and two fragmentation dates to the first host that
    ''' accepts them. The columns are read by position 1 to 4, and NULL becomes an empty string
    ''' before Fecha_Str.
    ''' </summary>
    Public Sub FechasdeProceso()
        Dim FH_Proceso As DataTable
        Dim FechaSubida As String = ""
        Dim FechaBajada As String = ""
        Dim Flag_Punto As String = ""
        Dim FlagPunto As Boolean = False
        Dim URL As String = ""
        Dim ConexionDB As OleDbConnection
        Dim FH_FragmentacionRegistro As String = String.Empty
        Dim FH_FragmentacionCaptura As String = String.Empty
        Dim FH_FragmentacionConexion As String = String.Empty

        Dim ServidorFechas As MxWs_ValidadoresFecha.MxWs_ValidadoresFecha = New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim xConfig As New MxStdBioSign.MxCL_ConfXML(FileConf)

        ' The connection is opened outside any Try, so a database failure propagates to the step
        ' 10 handler in TimerProceso_Elapsed.
        ConexionDB = New System.Data.OleDb.OleDbConnection
        ConexionDB.ConnectionString = strCon
        ConexionDB.Open()

        Dim MxFP As New MxCl_Punto(ConexionDB)

        For Each URL In xConfig.HttpColeccion
            Try
                ServidorFechas.Url = "http://" & URL & URLFechas
                FH_Proceso = MxFP.FH_Procesos()
                ' When FH_Procesos returns Nothing, FlagPunto stays False and the loop tries the
                ' next host with the same empty result.
                If Not FH_Proceso Is Nothing Then
                    If IsDBNull(FH_Proceso.Rows(0).Item(1)) Then
                        FechaSubida = ""
                    Else
                        FechaSubida = FH_Proceso.Rows(0).Item(1)
                    End If
                    If IsDBNull(FH_Proceso.Rows(0).Item(2)) Then
                        FechaBajada = ""
                    Else
                        FechaBajada = FH_Proceso.Rows(0).Item(2)
                    End If
                    If IsDBNull(FH_Proceso.Rows(0).Item(3)) Then
                        FH_FragmentacionRegistro = ""
                    Else
                        FH_FragmentacionRegistro = FH_Proceso.Rows(0).Item(3)

                    End If
                    If IsDBNull(FH_Proceso.Rows(0).Item(4)) Then
                        FH_FragmentacionCaptura = ""
                    Else
                        FH_FragmentacionCaptura = FH_Proceso.Rows(0).Item(4)

                    End If

                    ServidorFechas.SetFHSubidaBajada(Fecha_Str(FechaSubida), Fecha_Str(FechaBajada), Fecha_Str(FH_FragmentacionRegistro), Fecha_Str(FH_FragmentacionCaptura), NumPunto, PassCliente)
                    FlagPunto = True
                End If
            Catch ex As Exception
                FlagPunto = False
            End Try
            If FlagPunto = True Then
                Exit For
            End If
        Next
        ServidorFechas = Nothing
        MxFP = Nothing
        ConexionDB.Close()
        ConexionDB = Nothing


    End Sub

    ''' <summary>
    ''' Reports the current time, taken from FechaHoraReal and formatted by Fecha_Str, to hosts in
    ''' turn until one call succeeds.
    ''' </summary>
    Public Sub FechaHorasTablaPunto()
        Dim Key_Punto As String = ""
        Dim Fecha As String = ""
        Dim Flag As Boolean = False
        Dim URL As String = ""


        Dim ServidorFechas As MxWs_ValidadoresFecha.MxWs_ValidadoresFecha = New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim xConfig As New MxStdBioSign.MxCL_ConfXML(FileConf)

        For Each URL In xConfig.HttpColeccion
            Try
                ServidorFechas.Url = "http://" & URL & URLFechas
                Fecha = MxMd_Funciones.Fecha_Str(MxFc_Generales.FechaHoraReal)
                ServidorFechas.ActualizaFechaHorasTablaPunto(1, Fecha, NumPunto, PassCliente)
                Flag = True
            Catch ex As Exception
                Flag = False
            End Try
            If Flag Then
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Asks hosts in turn for a scheduled restart date and stops at the first non-empty answer. An
    ''' empty answer or an exception leaves FechaHoraReinicio as Nothing and ValidaFechaHoraReinicio
    ''' as False, so the final state reflects the last host tried.
    ''' </summary>
    Public Sub LeerFechaHoraReinicio()
        Dim URL As String = ""
        Dim xConfig As MxStdBioSign.MxCL_ConfXML
        Dim Fecha As String = ""

        Dim ServidorFechas As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha

        xConfig = New MxStdBioSign.MxCL_ConfXML(FileConf)

        For Each URL In xConfig.HttpColeccion
            Try
                ServidorFechas.Url = "http://" & URL & URLFechas
                Fecha = ServidorFechas.DameFechaHoraReinicio(NumPunto, PassCliente)
                If Not Fecha = "" Then
                    FechaHoraReinicio = MxStdBioSign.MxCl_ZonaHoraria.DataSet_FechaHora(MxStdBioSign.MxCl_ZonaHoraria.AjustarValoresFechaHora(Fecha))
                    ValidaFechaHoraReinicio = True
                Else
                    FechaHoraReinicio = Nothing
                    ValidaFechaHoraReinicio = False
                End If
                If ValidaFechaHoraReinicio = True Then
                    Exit For
                End If
            Catch ex As Exception
                ValidaFechaHoraReinicio = False
                FechaHoraReinicio = Nothing
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Stores the point's branch in SucursalPunto from the first host that returns a nonzero value.
    ''' Zero or an exception stores 0 and moves on to the next host.
    ''' </summary>
    Public Sub TraeSucursalPunto()
        Dim URL As String = ""
        Dim xConfig As MxStdBioSign.MxCL_ConfXML
        Dim Sucursal As Long = 0
        Dim valida As Boolean = False

        Dim WsSucursal As MxWs_Personal.MxWs_Personal = New MxWs_Personal.MxWs_Personal
        xConfig = New MxStdBioSign.MxCL_ConfXML(FileConf)

        For Each URL In xConfig.HttpColeccion
            Try
                WsSucursal.Url = "http://" & URL & URLPersonal
                Sucursal = WsSucursal.MxSucursalPunto(CLng(NumPunto), PassCliente)
                If Not Sucursal = 0 Then
                    SucursalPunto = Sucursal
                    valida = True
                Else
                    SucursalPunto = 0
                    valida = False
                End If
                If valida Then
                    Exit For
                End If

            Catch ex As Exception
                SucursalPunto = 0
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Rotates the queue once. The For limit is evaluated only at the start, so each original item
    ''' is dequeued exactly once. Items whose event still lacks ID_SERVIDOR go back to the end, and
    ''' the others are dropped. For example, with [5,7,9], where 7 already has a server ID, the
    ''' queue becomes [5,9]. It returns True whenever the queue was non-empty, even if nothing was
    ''' removed.
    ''' </summary>
    Public Function Conciliar_MiniHilo(ByRef Cola_MiniHilo As System.Collections.Queue, ByRef ConexionBD As OleDb.OleDbConnection) As Boolean
        Conciliar_MiniHilo = False
        Dim Id_Reg_evento As Long = 0

        If Cola_MiniHilo.Count > 0 Then
            For Vuelta As Integer = 1 To Cola_MiniHilo.Count
                Id_Reg_evento = CLng(Cola_MiniHilo.Dequeue)
                'Traemos informacion del registro y si no existe agregramos al queue
                If existe_IdServidor(Id_Reg_evento, ConexionBD) = False Then
                    Call Cola_MiniHilo.Enqueue(Id_Reg_evento)
                End If
            Next
            'Se hizo alguna conciliaxion
            Conciliar_MiniHilo = True
        End If
    End Function

    ''' <summary>
    ''' Defaults to True and returns False only when the event row exists and ID_SERVIDOR is NULL. A
    ''' missing row or any exception therefore counts as already synchronized, and
    ''' Conciliar_MiniHilo drops that ID.
    ''' </summary>
    Public Function existe_IdServidor(ByVal Id_Reg_Evento As Long, ByRef ConexionBD As OleDb.OleDbConnection) As Boolean
        existe_IdServidor = True
        Dim MxReg As MxCl_RegEventos
        Dim DatosRegevent As New DataTable
        Try
            MxReg = New MxCl_RegEventos(ConexionBD)
            DatosRegevent = MxReg.traer_RegEventos(Id_Reg_Evento)
            MxReg = Nothing
            If DatosRegevent.Rows.Count > 0 Then
                If IsDBNull(DatosRegevent.Rows(0).Item("ID_SERVIDOR")) Then
                    existe_IdServidor = False
                End If
            End If
            DatosRegevent.Dispose()
            DatosRegevent = Nothing
        Catch ex As Exception
        End Try
    End Function
End Class
