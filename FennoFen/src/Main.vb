' Starts the application: it verifies the XML configuration and restores it from backup copies
' when needed, and refuses to run while the repair process is active or when the single-process
' check fails. It also checks the point and client identifiers and has the repair executable
' rebuild a missing database. It then asks the first configured server whether the local database
' must be emptied, registers an instance number and a start time with the servers, and upgrades
' the local schema through existence-checked column and table changes. Finally it hands control to
' a display form chosen by screen width. The module-level paths DirWork, FileConf, FileBD and
' DirLog are assigned at the top of Main, and the helpers below read them.
Imports System.Runtime.CompilerServices
Imports System.Configuration.ConfigurationSettings
Imports System.Threading
Imports System.Xml
Imports MxStdBioSign
Module Main
    ''' <summary>
    ''' Created and started near the end of Main; it is shared so other code can reach the running
    ''' process scheduler.
    ''' </summary>
    Public oProcesos As MxCl_Procesos
    Private URLFechas As String = "/WebService/MxWs_ValidadoresFecha.asmx"
    <STAThread()> _
    Public Sub Main()
        ' Appended to each configured host to build the URL of the remote wipe service.
        Dim strIdWebService As String = "/webservice/MxWs_LimpiezaBD.asmx"
        Dim strUrlWebService As String = "http://"
        Dim strNumPunto As String = ""


        EscribirLogAux(DirLog, "-", 1)
        EscribirLogAux(DirLog, "Definiendo variables de webservices de Borrado.", 1)


        ' All later paths derive from the executable's folder, so the configuration, database and
        ' log locations move with the install.
        DirWork = Application.StartupPath
        FileBD = DirWork & "\BD\MxBiox_Cliente.mdb"
        FileConf = DirWork & "\Config\ConfXML.xml"
        DirLog = DirWork & "\Log"

        Try
            EscribirLogAux(DirLog, "-", 1)
            EscribirLogAux(DirLog, "Definiendo variables de configuracion.", 1)


            ' Or evaluates both sides, so VerificarFileConf also runs when the file is missing; it
            ' returns False rather than throwing in that case.
            If Not IO.File.Exists(FileConf) Or Not VerificarFileConf() Then
                EscribirLogAux(DirLog, "-", 1)
                EscribirLogAux(DirLog, "Archivo de configuracion dañado.", 1)
                EscribirLogAux(DirLog, "Inicio restauracion de archivo de configuracion.", 1)

                ' The second backup is tried only when the first one is missing. An exception
                ' thrown while copying jumps straight to the Catch below.
                If Not RestaurarFileConf(FileConfBck) Then
                    RestaurarFileConf(FileConfBck2)
                End If

                ' Restoration counts as successful only if the restored file passes the same node
                ' check; otherwise start-up stops here.
                If Not VerificarFileConf() Then
                    EscribirLogAux(DirLog, "-", 1)
                    EscribirLogAux(DirLog, "Archivos de backup dañados.", 1)
                    EscribirLogAux(DirLog, "Aplicacion Finalizada.", 1)
                    MessageBox.Show("Error 1722: No se puede abrir la aplicacion, comuniquese con el administrador.")
                    Exit Sub
                End If
            Else
                ' A healthy configuration only creates backup copies that do not yet exist;
                ' existing backups are not refreshed.
                VerificaCopiasConf()
            End If

        Catch ex As Exception
            EscribirLogAux(DirLog, "error de configs", 1)
            ' Even after an exception, start-up continues when the current file passes the node
            ' check.
            If Not VerificarFileConf() Then
                EscribirLogAux(DirLog, "-", 1)
                EscribirLogAux(DirLog, "Aplicacion Finalizada.", 1)
                MessageBox.Show("Error 1722: No se puede abrir la aplicacion, comuniquese con el administrador.")
                Exit Sub
            End If
        End Try


        ValidaVerificacion()


        EscribirLogAux(DirLog, "-", 1)
        EscribirLogAux(DirLog, "Pasando funcion de ValidaVerificacion.", 1)


        Dim Conf_XML As New MxCL_ConfXML(FileConf)
        ' An empty or "0" upgrade version is replaced with the running version, so the next start
        ' no longer meets this condition.
        If Conf_XML.VersionUpgrade = "" Or Conf_XML.VersionUpgrade = "0" Then
            Conf_XML.GrabaValoresXML(FileConf, "NEWVERSION", VersionSW)
            EscribirLogAux(DirLog, "-", 1)
            EscribirLogAux(DirLog, "Grabando XML NEWVERSION.", 1)
        End If
        Conf_XML.EscribirLog(DirLog, "-", 1)
        Conf_XML.EscribirLog(DirLog, "Se inicio la Aplicación", 1)
        Conf_XML.EscribirLog(DirLog, "Version Actual :" & VersionSW, 1)


        Try
            ' End terminates the whole process at once, so the application never runs alongside
            ' the database repair tool.
            If Localizar_Proceso("MxReparador") Then
                Conf_XML.EscribirLog(DirLog, "Aplicacion de reparacion de base de datos del cliente activa.", 1)
                MsgBox("Aplicacion de reparacion de base de datos de BioSign activa.")
                End
            End If
        Catch ex As Exception
            Conf_XML.EscribirLog(DirLog, "-Error en counters -", 1)
        End Try

        EscribirLogAux(DirLog, "-", 1)
        EscribirLogAux(DirLog, "Funcion de validacion de Proceso ValidarProcesoUnico2.", 1)


        Try
            ' A False result stops start-up, but an exception from the check is only logged and
            ' start-up continues.
            If Not ValidarProcesoUnico2(FileConf) Then
                Conf_XML.EscribirLog(DirLog, "No se pudo validar proceso unico, se cerrara la aplicacion", 1)
                Exit Sub
            End If
        Catch ex As Exception
            Conf_XML.EscribirLog(DirLog, "-Error en counters", 1)
        End Try

        Dim oExcel As New MxCl_Excel

        oExcel.limpiar_excels()
        oExcel = Nothing


        ' Evaluated here but used only later, to decide whether schema upgrades and the status
        ' form run.
        Dim VerificadorXML As Boolean = ValidaXML()
        ' With an invalid point the entry form runs, and End closes the process when that form
        ' closes, so start-up does not continue with the old identifiers.
        If Not PuntoEsValido() Then
            Application.Run(New MxFr_IngresoPunto)
            End
        End If

        THoraControl.Start()

        IdCliente = Conf_XML.IDCliente

        ' A missing database file is rebuilt by the repair executable, run with the arguments
        ' shown. The fixed 2-second pause gives it time to create the file before the size check
        ' below.
        If Not IO.File.Exists(FileBD) Then
            If Existe_Ejecutable(DirWork, "MxReparador.exe") Then
                Conf_XML.EscribirLog(DirLog, "Error, no se encuentra la base de datos, procedera a repararse.", 1)
                If Not IO.Directory.Exists(DirWork & "/BD") Then
                    IO.Directory.CreateDirectory(DirWork & "/BD")
                End If
                Lanzar_AppReparadorBD("MxReparador", "FennoFen", "SILENCIO")
                System.Threading.Thread.Sleep(2000)
            Else
                Conf_XML.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
            End If
        End If

        Dim oArchivo As New IO.FileInfo(FileBD)

        ' Size is stored in megabytes: a 3145728-byte file gives 3145728 / 1024 / 1024 = 3.
        If oArchivo.Exists Then
            TamañoBD = oArchivo.Length / 1024 / 1024
        End If

        Dim oCompact As New MxCl_CompactaBase


        EscribirLogAux(DirLog, "-", 1)
        EscribirLogAux(DirLog, "Escribiendo en el log el IdPunto y el IDCliente.", 1)


        Dim objConeccionSinUnico As OleDb.OleDbConnection = Nothing
        Dim objBorrado As MxWs_BorradoBD.MxWs_LimpiezaBD = Nothing
        Try
            objConeccionSinUnico = New OleDb.OleDbConnection
            objConeccionSinUnico.ConnectionString = strCon
            objConeccionSinUnico.Open()

            objBorrado = New MxWs_BorradoBD.MxWs_LimpiezaBD
            Dim strHTTP As String

            ' Exit For at the bottom of the loop ends it after the first host whatever the
            ' outcome, so only the first configured server is asked about the wipe flag.
            For Each strHTTP In Conf_XML.HttpColeccion

                objBorrado.Url = strUrlWebService & strHTTP & strIdWebService
                ' When the server flags this client and point, every user table is emptied. The
                ' flag is then reset to False, and the file is compacted only if that reset
                ' succeeds.
                If objBorrado.Flag_BorradoBD(Conf_XML.IDCliente, Conf_XML.IDPunto) Then

                    EscribirLogAux(DirLog, "-", 1)
                    EscribirLogAux(DirLog, "Empezando borrado.", 1)
                    Borrar_BaseDatos(objConeccionSinUnico)
                    EscribirLogAux(DirLog, "Termino borrado borrado.", 1)
                    If objBorrado.Cambiar_BorradoBD(Conf_XML.IDCliente, Conf_XML.IDPunto, False) Then
                        oCompact.CompactarBase()
                    End If
                End If
                Exit For
            Next
            objConeccionSinUnico.Close()
        Catch ex As Exception
            Conf_XML.EscribirLog(DirLog, "-", 1)
            Conf_XML.EscribirLog(DirLog, "Error en el borrado de tablas", 1)
            Conf_XML.EscribirLog(DirLog, "Error :" & ex.Message, 1)
        End Try

        ' Cleanup happens outside the Try so the service proxy and connection are released on both
        ' the success and error paths.
        oCompact = Nothing
        If Not objBorrado Is Nothing Then
            objBorrado.Dispose()
        End If
        objBorrado = Nothing
        If Not objConeccionSinUnico Is Nothing Then
            objConeccionSinUnico.Dispose()
        End If
        objConeccionSinUnico = Nothing

        ' NumPunto must be set before TraerFHServer or EnvioFechaInicioSistema run, since both
        ' send it to the server.
        NumPunto = Conf_XML.IDPunto

        Dim FStatusInicial As New MxFr_ValidaStatusInicial

        FStatusInicial.confXML = FileConf
        Dim oUpdate As New MxUpdateBioSign.MxFc_Update(Conf_XML.IDPunto, PassCliente)
        Dim DateInicio As Date = oUpdate.TraerFechaServidor(FileConf)

        Dim objRandom As New Random
        Dim randomNumber = objRandom.Next(100, 999)

        ' The 15-digit server timestamp (hours in 12-hour form, one digit of tenths of a second)
        ' followed by a 3-digit random suffix from 100 to 998 gives an 18-digit number. That fits
        ' in a Long, whose maximum has 19 digits.
        Dim strinstancia As String = DateInicio.ToString("yyyyMMddhhmmssf") & randomNumber
        Try
            NumeroInstancia = Long.Parse(strinstancia)
            Conf_XML.EscribirLogs("Se inicia la aplicacion con la instancia : " & NumeroInstancia, 1)

            Dim objFechaServer As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
            Dim strHTTP As String
            ' A 5000 ms timeout keeps an unreachable server from delaying start-up for long.
            objFechaServer.Timeout = 5000
            For Each strHTTP In Conf_XML.HttpColeccion
                objFechaServer.Url = strUrlWebService & strHTTP & URLFechas
                objFechaServer.GrabarInstanciaPunto(Conf_XML.IDPunto, PassCliente, NumeroInstancia)
                ' Only the first server receives the instance number. Any error here, including a
                ' parse failure, is logged and start-up continues.
                Exit For
            Next
        Catch ex As Exception
            Conf_XML.EscribirLog(DirLog, "-", 1)
            Conf_XML.EscribirLog(DirLog, "Error al registrar la instancia", 1)
            Conf_XML.EscribirLog(DirLog, "Error :" & ex.Message, 1)
        End Try


        ' Each upgrade step checks the current schema first, so repeated starts leave an already
        ' upgraded database unchanged. Application.Run blocks until the status form closes.
        If VerificadorXML = True Then
            ValidaImpresora()
            Crea_MarcacionPresencia()
            Crea_SoloSucursal()

            Alter_Columna_CodEmpleado()

            Corregir_NombreTurnos()

            CreaTabla_MX22_JUSTIFICACION()

            Corregir_MarcacionClave()

            Corregir_TablaPersonaCampoUsoHuella()

            Corregir_TablaHuellasCampoUsoHuella()

            Application.Run(FStatusInicial)
        Else
            ' The message is shown once; start-up ends here on the OK result.
            If MsgBox("Error de Conexion Existe un problema en el archivo de configuracion", MsgBoxStyle.Critical, "Error de Configuración") Then
                Exit Sub
            End If
        End If
        FStatusInicial = Nothing


        Conf_XML.EscribirLog(DirLog, "Aplicación Sincronizanda, Fecha y Hora Obtenida: " & FechaHoraReal().ToString, 1)


        ' AutoReset makes the timer fire repeatedly instead of only once.
        TAcumTiempoSysOp.AutoReset = True
        TAcumTiempoSysOp.Start()

        Try

            ' Clears read-only or hidden attributes so the database can be written. A failure is
            ' only logged.
            IO.File.SetAttributes(FileBD, IO.FileAttributes.Normal)
        Catch ex As Exception
            Conf_XML.EscribirLog(DirLog, "Error al tratar de cambiar los permisos de la base de datos a Normal.", 1)
        End Try
        oProcesos = New MxCl_Procesos
        oProcesos.FechasdeProceso()

        ' Reports this point as active, with the current real time, to the first server that
        ' accepts the call.
        EnvioFechaInicioSistema()

        Dim objCompact As New MxCl_CompactaBase


        Try
            objCompact.BorradoRegistros()
            Conf_XML.EscribirLog(DirLog, "-", 1)
            Conf_XML.EscribirLog(DirLog, "Borrado de Registros Antiguos Correcto.", 1)
        Catch ex As Exception
            Conf_XML.EscribirLog(DirLog, "-", 1)
            Conf_XML.EscribirLog(DirLog, "Error en Borrado de Registros Antiguos en la Base de Datos.", 1)
            Conf_XML.EscribirLog(DirLog, "Error :" & ex.Message, 1)
        End Try

        ' The scheduler reads its restart time and branch before ForzarActualizacion and
        ' EncenderTimer, which run last.
        oProcesos.LeerFechaHoraReinicio()

        oProcesos.TraeSucursalPunto()

        oProcesos.ForzarActualizacion()

        oProcesos.EncenderTimer()


        Conf_XML = Nothing
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()
        ' Update stamps are set ahead of the real time by the sync interval plus 180 seconds; with
        ' a 60-second interval they land 240 seconds ahead. The Boolean result is not checked
        ' here.
        Corrector_TurnosNulos(Conexion_BD, FechaHoraReal, oProcesos.SegundosparaSincronizar + 180)
        Conexion_BD.Close()
        Conexion_BD.Dispose()
        Conexion_BD = Nothing

        objSinUnico = New MxCl_MiniSincronizador

        Dim centro As New Point(0, 0)
        ' Bounds of the screen that contains the point (0, 0). A width of 1024 or more opens
        ' MxFr_Display, and 800, for example, opens MxFr_Display2.
        Dim limites As Rectangle = Screen.GetBounds(centro)
        If limites.Width >= 1024 Then
            frmDisplay = New MxFr_Display
            ' DisplayEjecucion keeps the name of the form that is actually running, for code that
            ' must know which display is active.
            DisplayEjecucion = frmDisplay.Name
            Application.Run(frmDisplay)
        Else
            frmDisplay2 = New MxFr_Display2
            DisplayEjecucion = frmDisplay2.Name
            Application.Run(frmDisplay2)
        End If

        ' Reached only after the display form's message loop ends.
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Relies on NumPunto, PassCliente and FileConf already being set by Main.
    ''' </summary>
    Public Function TraerFHServer() As Date
        Dim UifDate As New MxUpdateBioSign.MxFc_Update(NumPunto, PassCliente)
        TraerFHServer = UifDate.TraerFechaServidor(FileConf)
    End Function


    ''' <summary>
    ''' Returns True only when the file loads as well-formed XML and the configuration class can be
    ''' built from it and its SQW call completes. Any exception at either level gives False.
    ''' </summary>
    Private Function ValidaXML() As Boolean
        Try
            Dim Doc As New XmlDocument
            Doc.Load(FileConf)


            Try
                Dim objConf As New MxCL_ConfXML(FileConf)
                objConf.SQW(FileConf)
                ValidaXML = True
            Catch ex As Exception
                ValidaXML = False
            End Try
        Catch ex As Exception
            ValidaXML = False
        End Try
    End Function


    ''' <summary>
    ''' Both IDPUNTO and IDCLIENTE must parse as Long and be non-zero: "0" for the point gives
    ''' False, and text such as "abc" throws in Long.Parse and also gives False.
    ''' </summary>
    Function PuntoEsValido() As Boolean
        PuntoEsValido = False
        Dim oConf As New MxCL_ConfXML(FileConf)
        Dim StrIDPunto As String = oConf.ExtraerValoresXML(FileConf, "IDPUNTO")
        Dim StrIDCliente As String = oConf.ExtraerValoresXML(FileConf, "IDCLIENTE")
        Try
            Dim lngIDPunto As Long = Long.Parse(StrIDPunto)
            Dim lngIDCliente As Long = Long.Parse(StrIDCliente)
            If lngIDPunto <> 0 And lngIDCliente <> 0 Then
                PuntoEsValido = True
            End If
        Catch ex As Exception
            PuntoEsValido = False
        End Try


    End Function

    ''' <summary>
    ''' Unlike the wipe and instance loops, this one moves on to the next host when a call throws
    ''' and stops at the first success. If every host fails, the failure is silently ignored.
    ''' </summary>
    Private Sub EnvioFechaInicioSistema() 'cadenahttp
        Dim strHTTP As String = ""
        Dim blnres As Boolean = False
        Dim dtmFechaServidor As Date
        Dim strFechaServidor As String = ""
        Dim objUpdate As New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim oConf As New MxCL_ConfXML(FileConf)

        For Each strHTTP In oConf.HttpColeccion
            Try

                objUpdate.Url = "http://" & strHTTP & URLFechas
                strFechaServidor = Fecha_Str(FechaHoraReal)
                objUpdate.ActualizaFechaHorasTablaPunto(Enumeracion.eEstatusPunto.Activo, strFechaServidor, NumPunto, PassCliente)
                blnres = True
            Catch ex As Exception
                blnres = False
            End Try
            If blnres Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' In the OLE DB tables schema, column 2 holds the table name and column 3 its type. The
    ''' restriction array already filters on "TABLE", and the loop check excludes views and system
    ''' tables again.
    ''' </summary>
    Public Function Traer_Tablas(ByRef Conexion_BD As OleDb.OleDbConnection) As Collection
        Dim dt As DataTable = Conexion_BD.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, _
            New Object() {Nothing, Nothing, Nothing, "TABLE"})

        Dim Recorredor As DataRow
        Traer_Tablas = New Collection()
        For Each Recorredor In dt.Rows
            If Recorredor(3) = "TABLE" Then
                Traer_Tablas.Add(Recorredor(2))
            End If
        Next

        dt.Dispose()
        dt = Nothing

    End Function

    ''' <summary>
    ''' Returns True as soon as one running process matches the name. A process that throws during
    ''' the check is logged and skipped rather than ending the scan.
    ''' </summary>
    Private Function Localizar_Proceso(ByVal Nombre_Proceso As String) As Boolean

        Dim Proceso_OnOff As Boolean = False
        Dim NumeroDeProcesos As Int64 = 0


        NumeroDeProcesos = Process.GetProcesses.Length
        Dim SiProceso As Process = New Process
        Dim Proceso As Process
        For Each Proceso In Process.GetProcesses()
            Try
                If MxStdBioSign.EsProceso(Proceso, Nombre_Proceso) Then
                    Proceso_OnOff = True
                    Exit For
                End If
            Catch ex As Exception
                ' Rebuilds the log path from the startup folder before writing, so logging works
                ' even if the module paths were not yet set.
                DirWork = Application.StartupPath
                DirLog = DirWork & "\Log"
                EscribirLogAux(DirLog, "-", 1)
                EscribirLogAux(DirLog, "Error 696 - Proceso desconocido .ProcessName " & ex.Message.ToString, 1)
            End Try

        Next

        SiProceso.Dispose()
        SiProceso = Nothing
        Return Proceso_OnOff
    End Function

    ''' <summary>
    ''' Creates a backup only where none exists, so a backup is taken once from the current file and
    ''' later edits are not copied.
    ''' </summary>
    Public Sub VerificaCopiasConf()
        If IO.File.Exists(FileConf) Then
            If Not IO.Directory.Exists(DirWork & "/BD") Then
                IO.Directory.CreateDirectory(DirWork & "/BD")
            End If

            If Not IO.File.Exists(FileConfBck) Then
                CopiaArchivo(FileConf, FileConfBck)
            End If

            If Not IO.File.Exists(FileConfBck2) Then
                CopiaArchivo(FileConf, FileConfBck2)
            End If


        End If
    End Sub

    ''' <summary>
    ''' Returns False when the backup file does not exist. Any I/O exception propagates to the
    ''' caller.
    ''' </summary>
    Public Function RestaurarFileConf(ByVal Ruta As String) As Boolean
        Dim Resp As Boolean = False


        If IO.File.Exists(Ruta) Then
            If IO.File.Exists(FileConf) Then
                ' File.Copy with overwrite fails on a read-only destination, so the attribute is
                ' cleared first.
                IO.File.SetAttributes(FileConf, IO.FileAttributes.Normal)
            End If

            IO.File.Copy(Ruta, FileConf, True)

            ' After restoring, the live file is set read-only and the backup read-only and hidden.
            IO.File.SetAttributes(FileConf, IO.FileAttributes.ReadOnly)
            IO.File.SetAttributes(Ruta, IO.FileAttributes.ReadOnly Or IO.FileAttributes.Hidden)

            Resp = True
            Return Resp

        End If

    End Function

    ''' <summary>
    ''' Every listed node must be a direct child of the root with non-empty text. For example, an
    ''' HTTP3 element with empty text makes the result False, as does a file that cannot be loaded.
    ''' </summary>
    Public Function VerificarFileConf() As Boolean
        Dim Resp As Boolean = True
        Dim nodeNames As New ArrayList()
        nodeNames.Add("HTTP1")
        nodeNames.Add("HTTP2")
        nodeNames.Add("HTTP3")
        nodeNames.Add("HTTP4")
        nodeNames.Add("SHOWDIALOGSYNC")

        Dim Doc As New XmlDocument
        Try
            Doc.Load(FileConf)
            Dim n As XmlNode
            Dim BSW As Boolean
            Dim strNode As String
            For Each strNode In nodeNames
                BSW = False
                For Each n In Doc.DocumentElement.ChildNodes
                    If n.Name = strNode Then
                        If n.InnerText <> "" Then
                            BSW = True
                            Exit For
                        End If
                    End If
                Next
                If BSW = False Then
                    Resp = False
                    Exit For
                End If
            Next
            Doc = Nothing
        Catch ex As Exception
            Resp = False
        End Try
        Return Resp
    End Function

    Private Sub ValidaImpresora()
        Valida_Valores_XML(FileConf, "IMPRESORA")
    End Sub

    Private Sub ValidaVerificacion()
        Valida_Valores_XML(FileConf, "SOLOVERIFICA")
    End Sub

    ''' <summary>
    ''' DELETE empties the table but keeps its structure. A name that does not exist is skipped
    ''' instead of raising an error.
    ''' </summary>
    Public Sub Eliminar_Tabla(ByVal Nombre_Tabla As String, _
                          ByRef Conexion_BD As OleDb.OleDbConnection)

        Dim Resultado As Boolean = False

        Dim ObjCommand As OleDb.OleDbCommand
        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        Dim strComando As String = " DELETE FROM [" & Nombre_Tabla & "]"

        If Estructura.ExisteTabla(Nombre_Tabla) Then
            ObjCommand = New OleDb.OleDbCommand(strComando, Conexion_BD)
            ObjCommand.ExecuteNonQuery()
            ObjCommand.Dispose()
            ObjCommand = Nothing
        End If
        Estructura = Nothing
    End Sub

    ''' <summary>
    ''' Empties every user table on the open connection it is given. Tables are processed in schema
    ''' order, with no transaction around them.
    ''' </summary>
    Public Sub Borrar_BaseDatos(ByRef Conexion_BD As OleDb.OleDbConnection)

        Dim col_Tablas As Collection = Traer_Tablas(Conexion_BD)
        Dim strTable As String
        For Each strTable In col_Tablas
            Eliminar_Tabla(strTable, Conexion_BD)
        Next
        col_Tablas = Nothing

    End Sub
    ''' <summary>
    ''' The existence check means the column is added only once, so repeated starts do nothing.
    ''' </summary>
    Private Sub Corregir_TablaHuellasCampoUsoHuella()
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        Dim strTabla As String = "MX03_HUELLA"
        Dim strColumna As String = "MX03_FHUSOHUELLA"

        If Not Estructura.ExisteColumna(strTabla, strColumna) Then
            Estructura.CrearColumna(strTabla, strColumna, " DATETIME NULL")
        End If
        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing
    End Sub


    Private Sub Corregir_TablaPersonaCampoUsoHuella()
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        Dim strTabla As String = "MX01_PERSONAL"
        Dim strColumna As String = "MX01_FHUSOHUELLA"

        If Not Estructura.ExisteColumna(strTabla, strColumna) Then
            Estructura.CrearColumna(strTabla, strColumna, " DATETIME NULL")
        End If
        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing
    End Sub

    Private Sub Corregir_MarcacionClave()
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        Dim strTabla As String = "MX01_PERSONAL"
        Dim strColumna As String = "MX01_MARCACIONCLAVE"

        If Not Estructura.ExisteColumna(strTabla, strColumna) Then
            Estructura.CrearColumna(strTabla, strColumna, " int null DEFAULT 0")
        End If
        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing
    End Sub

    Private Sub Crea_MarcacionPresencia()
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        Dim strTabla As String = "MX01_PERSONAL"
        Dim strColumna As String = "MX01_PRESENCIA"

        If Not Estructura.ExisteColumna(strTabla, strColumna) Then
            Estructura.CrearColumna(strTabla, strColumna, "int null DEFAULT 0")
        End If
        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing
    End Sub

    Private Sub Corregir_CampoUsoHuella()
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        Dim strTabla As String = "MX01_PERSONAL"
        Dim strColumna As String = "MX01_FHUSOHUELLA"

        If Not Estructura.ExisteColumna(strTabla, strColumna) Then
            Estructura.CrearColumna(strTabla, strColumna, " DATETIME NULL")
        End If
        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing
    End Sub

    ''' <summary>
    ''' Widens the turn name to 14 characters only when the current length is shorter: 10 is
    ''' altered, 20 is left alone.
    ''' </summary>
    Private Sub Corregir_NombreTurnos()
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()
        Dim Estructura As New MxCl_Estructura(Conexion_BD)
        Dim strTabla As String = "MX04_TURNO"
        Dim strColumna As String = "MX04_NOMBRE"

        If Estructura.ExisteColumna(strTabla, strColumna) Then
            Dim Schema As New DataColumn
            Schema = Estructura.TraerColumna(strTabla, strColumna)
            If Schema.MaxLength < 14 Then
                Estructura.AlterarColumna(strTabla, strColumna, "TEXT(14)")
            End If
        End If
        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing

    End Sub

    ''' <summary>
    ''' After the column is created, Inicializa_Campo fills it with 0, which only happens on the run
    ''' that adds the column.
    ''' </summary>
    Private Sub Crea_SoloSucursal()
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        Dim strTabla As String = "MX01_PERSONAL"
        Dim strColumna As String = "MX01_SOLOSUCURSAL"

        If Not Estructura.ExisteColumna(strTabla, strColumna) Then
            Estructura.CrearColumna(strTabla, strColumna, "int null DEFAULT 0")
            Estructura.Inicializa_Campo(strTabla, strColumna, 0, Conexion_BD)
        End If
        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing

    End Sub


    Private Sub Alter_Columna_CodEmpleado()
        ' Clears the database file's attributes first so a read-only file does not block the
        ' ALTER.
        IO.File.SetAttributes(FileBD, IO.FileAttributes.Normal)
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        ' Any non-string type, for example an Int32 column, is converted to TEXT(20). A column
        ' that is already a string is left as it is.
        If Estructura.TraerColumna("MX01_PERSONAL", "MX01_CODEMPLEADO").DataType.ToString <> "System.String" Then
            Estructura.AlterarColumna("MX01_PERSONAL", "MX01_CODEMPLEADO", "TEXT(20)")
        End If

        Conexion_BD.Close()

        Conexion_BD = Nothing
    End Sub

    Private Sub CreaTabla_MX22_JUSTIFICACION()
        IO.File.SetAttributes(FileBD, IO.FileAttributes.Normal)
        Dim Conexion_BD As New OleDb.OleDbConnection
        Conexion_BD.ConnectionString = strCon
        Conexion_BD.Open()

        Dim Estructura As New MxCl_Estructura(Conexion_BD)

        ' Creates the table only when it is absent, with MX22_ID as primary key and a required
        ' MX22_OBS text of up to 100 characters.
        If Not Estructura.ExisteTabla("MX22_JUSTIFICACION") Then
            Dim strComando As String
            Dim ObjCommand As OleDb.OleDbCommand
            strComando = "CREATE TABLE [MX22_JUSTIFICACION](MX22_ID DECIMAL, "
            strComando &= "MX00_IDCLIENTE INT NULL,"
            strComando &= "MX14_ID INT NULL,"
            strComando &= "MX01_ID INT NULL,"
            strComando &= "MX22_FECHA1 DATETIME NULL,"
            strComando &= "MX22_FECHA2 DATETIME NULL,"
            strComando &= "MX22_OBS TEXT(100) NOT NULL, "
            strComando &= "FECHAELIMINACION DATETIME NULL,"
            strComando &= "FECHAACTUALIZACION DATETIME NULL,"
            strComando &= "CONSTRAINT table2_PK PRIMARY KEY(MX22_ID)); "
            ObjCommand = New OleDb.OleDbCommand(strComando, Conexion_BD)
            ObjCommand.ExecuteNonQuery()
        End If

        Conexion_BD.Close()
        Estructura = Nothing
        Conexion_BD = Nothing
    End Sub

    ''' <summary>
    ''' Finds events that have a shift assignment and shift id but all four shift times empty, and
    ''' copies the four times from the assignment into the event. Rows deleted on either side are
    ''' excluded.
    ''' </summary>
    Private Function Corrector_TurnosNulos(ByVal objConeccion As OleDb.OleDbConnection, ByVal FechaServidor As Date, Optional ByVal SegDistancia As Integer = 0) As Boolean
        Corrector_TurnosNulos = True
        Dim objCommand As OleDb.OleDbCommand
        Dim objAdapter As OleDb.OleDbDataAdapter
        Dim objRow As DataRow
        Dim strSqlTurnos As String
        Dim strSqlUpdate As String
        Dim objTablaTurnos As DataTable
        Try
            strSqlTurnos = "Select Mx13.Mx13_Id, " & _
                           "       Mx10.Mx10_Fh1, Mx10.Mx10_Fh2, " & _
                           "       Mx10.Mx10_Fh3, Mx10.Mx10_Fh4 " & _
                           " From Mx10_AsignacionTurno 	Mx10 " & _
                           "        inner join Mx13_Reg_Evento	Mx13 " & _
                           "        on (Mx13.Mx10_Asigturno=Mx10.Mx10_Id and " & _
                           "            Mx13.Mx10_Asigturno is not null) " & _
                           "         Where Mx13.Mx13_FH1_Turno is null and " & _
                           "          Mx13.Mx13_FH2_Turno is null and " & _
                           "           Mx13.Mx13_FH3_Turno is null and " & _
                           "           Mx13.Mx13_FH4_Turno is null and " & _
                           "           Mx13.Mx04_IDTurno is not null and " & _
                           "         Mx10.FechaEliminacion is null and " & _
                           "         Mx13.FechaEliminacion is null    " & _
                           "  "

            If Not objConeccion Is Nothing Then
                objTablaTurnos = New DataTable
                objAdapter = New OleDb.OleDbDataAdapter(strSqlTurnos, objConeccion)
                ' AddWithKey also loads primary key information into the table while filling it.
                objAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                objAdapter.Fill(objTablaTurnos)
                objAdapter = Nothing
                If objTablaTurnos.Rows.Count > 0 Then
                    For Each objRow In objTablaTurnos.Rows

                        ' OLE DB binds "?" markers by position, so the parameters below must be
                        ' added in exactly this order.
                        strSqlUpdate = "Update Mx13_Reg_Evento " & _
                                        "    Set MX13_FH1_TURNO=?, " & _
                                        "        MX13_FH2_TURNO=?, " & _
                                        "        MX13_FH3_TURNO=?, " & _
                                        "        MX13_FH4_TURNO=?, " & _
                                        "        FECHAACTUALIZACION=? " & _
                                        " Where Mx13_Id=? " & _
                                        " "

                        objCommand = New OleDb.OleDbCommand(strSqlUpdate, objConeccion)
                        objCommand.Parameters.Add("@MX13_FH1_TURNO", objRow("Mx10_Fh1")).OleDbType = OleDb.OleDbType.Date
                        objCommand.Parameters.Add("@MX13_FH2_TURNO", objRow("Mx10_Fh2")).OleDbType = OleDb.OleDbType.Date
                        objCommand.Parameters.Add("@MX13_FH3_TURNO", objRow("Mx10_Fh3")).OleDbType = OleDb.OleDbType.Date
                        objCommand.Parameters.Add("@MX13_FH4_TURNO", objRow("Mx10_Fh4")).OleDbType = OleDb.OleDbType.Date
                        objCommand.Parameters.Add("@FECHAACTUALIZACION", FechaServidor.AddSeconds(SegDistancia)).OleDbType = OleDb.OleDbType.Date
                        objCommand.Parameters.Add("@Mx13_Id", objRow("Mx13_Id"))
                        objCommand.ExecuteNonQuery()
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any error returns False. Rows updated before the error stay updated, since no
            ' transaction is used.
            Corrector_TurnosNulos = False
        End Try
    End Function

End Module
