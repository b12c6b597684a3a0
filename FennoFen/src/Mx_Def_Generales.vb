' Holds the program's shared state as module-level fields: file paths, the Jet connection string,
' session and sync flags, open form references and service paths, plus helper routines used across
' the application. Two timers act as watchdogs. TAcumTiempoSysOp restarts the program when the
' system tick counter wraps. THoraControl restarts it after a large wall-clock jump or at a
' scheduled remote restart time, and runs a forced update when FlagForzarUp is set. Each restart
' runs RunAppBioSign.exe with -Run and ends the current process; if that launch throws, the wrap
' path logs and exits through Application.Exit, while the other paths log and start the timers
' again. The remaining helpers add and reset keys in an XML config file, read the last Jet
' autonumber, build export tables from Access or SQL Server, find a running program's folder to
' launch a sibling executable, rotate a text log and copy a file as hidden.
Imports System
Imports System.ComponentModel
Imports System.Threading
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Reflection
Imports System.Windows.Forms
Imports MxStdBioSign
Imports FennoFen.Main
Imports FennoFen.MxFc_Generales
Imports FennoFen.Mx_Efectos
Imports FennoFen.Mx_ModuloWSWebService
Imports FennoFen.Mx_ConfCliente
Imports FennoFen.MxFC_ManejoHuellas
Imports FennoFen.Mx_Def_Generales
Imports XL = Microsoft.Office.Interop.Excel
Imports ICSharpCode.SharpZipLib.Zip
Imports FennoFen.MxFr_MarcacionesOperadorSup
Imports FennoFen.MxFr_Operadores
Imports System.Net.Mail
Imports FennoFen.MxFr_MensajeConexion
Imports System.Data.SqlClient.SqlConnection
Imports System.Data.SqlClient.SqlCommand
Imports FennoFen.Mx_Cl_SendMail

Module Mx_Def_Generales

    ''' <summary>
    ''' All paths below derive from the startup folder and are computed once, when the module is
    ''' first used. Later changes to DirWork therefore do not update FileBD, strCon or DirLog.
    ''' </summary>
    Public DirWork As String = Application.StartupPath
    Public FileConf As String = Application.StartupPath + "\Config\ConfXML.xml"
    Public FileBD As String = DirWork + "\BD\MxBiox_Cliente.mdb"
    Public FileConfBck As String = Application.StartupPath + "\CfgBck.mx"
    Public FileConfBck2 As String = Application.StartupPath + "\BD\campfix.mx"
    Public PassBD As String = "<DB_PASSWORD>"
    ''' <summary>
    ''' Jet 4.0 OLE DB connection to the Access file in FileBD, opened with the PassBD password. It
    ''' is evaluated at module initialization, so it keeps FileBD as it was at that moment.
    ''' </summary>
    Public strCon As String = _
       "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
       FileBD & ";Jet OLEDB:Database Password=" & PassBD & ";"

    Public DirLog As String = DirWork & "\Log"
    Public VersionSW As String = "1.3.3"
    Public Tolerancia As Long = 25
    Public NumeroInstancia As Long

    Public FechaHoraInicioApp As Date
    Public TiempoMsSysOp As Long
    ''' <summary>
    ''' Seeded with the tick count at module initialization and refreshed every second by
    ''' TAcumTiempoSysOp_Elapsed. A stored value larger than the current count is read as the
    ''' counter having wrapped.
    ''' </summary>
    Public TiempoSysOpAnt As Int64 = Environment.TickCount
    Public FechaHoraServer As Boolean
    Public FechaHoraReinicio As Date
    ''' <summary>
    ''' FechaHoraReinicio is acted on only while this is True; THoraControl_Elapsed clears both
    ''' fields whenever it attempts a remote restart.
    ''' </summary>
    Public ValidaFechaHoraReinicio As Boolean = False
    ' True when the program ends through Application.Exit. Mono raises the forms' Closing event
    ' for Application.Exit, which Windows does not; the Closing handlers that keep their form
    ' open let this close through, as it goes on Windows.
    Public SalidaDeAplicacion As Boolean = False
    Public TamañoBD As Double = 0
    Public LeyendoHuellas As Boolean = False

    ''' <summary>
    ''' Ticks every 2 seconds; its handler compares consecutive wall-clock readings and checks the
    ''' scheduled restart and the forced update. System.Timers.Timer raises Elapsed on a thread-pool
    ''' thread, so the handler shares these module fields with the UI thread.
    ''' </summary>
    Public WithEvents THoraControl As New System.Timers.Timer(2000)
    ''' <summary>
    ''' Ticks every second to detect the tick-counter wrap. Both timers are created stopped and only
    ''' tick once started.
    ''' </summary>
    Public WithEvents TAcumTiempoSysOp As New System.Timers.Timer(1000)

    Public IdCliente As Long = 0
    Public IDSensor As String
    Public NumPunto As String
    Public SucursalPunto As Long
    Public PassCliente As String = "<CLIENT_PASSWORD_HASH>"


    Public LicenciaValida As Boolean
    Public VersionValida As Boolean

    Public Rut_Persona As String
    Public NombrePersona As String = ""
    Public AvisoPersona As String = ""
    Public NombreDelTurno As String = Nothing
    Public EstadodelDisplay As String = Nothing
    Public DisplayEjecucion As String = ""

    Public conec As MxFr_MensajeConexion = New MxFr_MensajeConexion

    Public objSinUnico As MxCl_MiniSincronizador
    Public Bandera_IcoActualizador2 As Boolean = False
    Public Bandera_IcoActualizador As Boolean = False
    Public BandaSangre As Boolean = False
    Public FhMaqAnt As Date
    Public FlagFhMaqAnt As Boolean
    Public FlagForzarUp As Boolean = False

    Public FlagSincronizando As Boolean
    Public FlagMiniSincronizando As Boolean
    Public FlagCapturando As Boolean
    Public Flag_FechaInsert As Date = Nothing
    Public FlagMarcaRut As Boolean = False
    Public Huellas As DataTable
    ''' <summary>
    ''' CDate("01/01/0001") equals Date.MinValue, which is the same value as Nothing for a Date.
    ''' </summary>
    Public FechaAvisoPersona As Date = CDate("01/01/0001")

    ''' <summary>
    ''' The platform's separator: '\' on Windows, '/' on Unix-like systems under Mono.
    ''' </summary>
    Public Slash As Char = Path.DirectorySeparatorChar

    Public frm_Marcaciones As MxFr_MarcacionesDiarias
    Public frm_Marcaciones2 As MxFr_MarcacionesDiarias2
    Public frmDisplay2 As FennoFen.MxFr_Display2
    Public frmDisplay As FennoFen.MxFr_Display

    Public pAutentia As ZalveNor.Autentia

    Public URLFechas As String = "/WebService/MxWs_ValidadoresFecha.asmx"
    Public URLFechas2 As String = "/WebService/wsMxBiox_20.asmx"

    Public protocolWsMxBiox As String = "http://"
    Public urlWsMxBiox As String = "/webservice/wsMxBiox_20.asmx"
    Public urlBaseMxBiox As String = ""
    Public DiasAsignaturno As Double = 10
    Public DiasRegEvento As Double = 20
    ''' <summary>
    ''' Makes sure the root element of the XML file has a direct child named kEY. It appends one
    ''' when none exists and leaves the file untouched when one does. A new SOLOVERIFICA element
    ''' starts as "0", and any other key starts as empty text. The file is set to Normal before
    ''' saving and back to ReadOnly afterwards, so a config file kept read-only can still be
    ''' written.
    ''' </summary>
    Public Function Valida_Valores_XML(ByVal RutaArchivoXML As String, ByVal kEY As String) As String
        Dim appSettings As XmlNodeList
        Dim folderNode As XmlNode
        Dim NoExisteKey As Boolean
        Dim NodoNuevo As XmlElement

        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.Load(RutaArchivoXML)
        appSettings = xmlDoc.DocumentElement.ChildNodes
        ' Only the root's direct children are searched; the first match sets NoExisteKey to True
        ' and stops the loop. Despite its name, True here means the key was found. With no
        ' children at all, the flag keeps its default False and the key is added.
        For Each folderNode In appSettings
            '01
            If folderNode.Name <> kEY Then
                NoExisteKey = False
            Else
                NoExisteKey = True
                Exit For
            End If
        Next
        If NoExisteKey = False Then
            ' XmlDocument.Save fails on a read-only file, so the attributes are cleared first.
            File.SetAttributes(RutaArchivoXML, FileAttributes.Normal)
            '0.21

            NodoNuevo = xmlDoc.CreateElement(kEY)
            If kEY = "SOLOVERIFICA" Then
                NodoNuevo.InnerText = "0"
            Else
                NodoNuevo.InnerText = ""
            End If
            xmlDoc.DocumentElement.AppendChild(NodoNuevo)
            xmlDoc.Save(RutaArchivoXML)
            '0.21
            File.SetAttributes(RutaArchivoXML, FileAttributes.ReadOnly)
        End If
    End Function
    ''' <summary>
    ''' Resets the first root child named kEY to "0" by replacing it with a freshly created element,
    ''' so any attributes or children the old element had are dropped. The file is made Normal
    ''' before loading and set back to ReadOnly only when a match is saved. When no element matches,
    ''' nothing is saved and the file stays Normal.
    ''' </summary>
    Public Function graba_Valor(ByVal RutaArchivoXML As String, ByVal kEY As String) As String
        Dim appSettings As XmlNodeList
        Dim folderNode As XmlNode

        Dim xmlDoc As XmlDocument = New XmlDocument()
        '0.21
        File.SetAttributes(RutaArchivoXML, FileAttributes.Normal)
        Dim NodoNuevo As XmlElement = xmlDoc.CreateElement(kEY)
        xmlDoc.Load(RutaArchivoXML)
        appSettings = xmlDoc.DocumentElement.ChildNodes
        ' The first existing element named kEY is replaced by a new element holding "0" and the
        ' file is saved. NodoNuevo is always created empty, so it always gets "0".
        For Each folderNode In appSettings
            '01
            If folderNode.Name = kEY Then
                If NodoNuevo.InnerText = "" Then
                    NodoNuevo.InnerText = "0"
                End If
                xmlDoc.DocumentElement.ReplaceChild(NodoNuevo, folderNode)
                xmlDoc.Save(RutaArchivoXML)
                '0.21
                File.SetAttributes(RutaArchivoXML, FileAttributes.ReadOnly)
                Exit For
            End If
        Next
    End Function

    Public Function Identity(ByRef Cn As OleDb.OleDbConnection, Optional ByRef Tr As OleDb.OleDbTransaction = Nothing) As String
        'Capturar la id generada al insertar un registro
        'Requiere conexión activa (Cn) y transacción opcional (Tr)
        Dim cm As OleDb.OleDbCommand
        Dim dr As OleDb.OleDbDataReader
        Dim T As String
        Dim SelectIdentity As String = "select @@Identity"

        ' OleDb rejects a command on a connection with a pending transaction unless the command is
        ' given that transaction, which is why there are two constructors.
        If Not IsNothing(Tr) Then
            cm = New OleDb.OleDbCommand(SelectIdentity, Cn, Tr)
        Else
            cm = New OleDb.OleDbCommand(SelectIdentity, Cn)
        End If

        dr = cm.ExecuteReader()
        dr.Read()
        ' The first column of the single row is converted implicitly to String by the assignment.
        T = dr(0)
        ' The reader is closed before returning because an OleDb connection allows only one open
        ' reader, and the caller's next command would otherwise fail.
        dr.Close()
        dr = Nothing
        Return T
    End Function

    ''' <summary>
    ''' Environment.TickCount is a signed 32-bit millisecond counter that wraps from Int32.MaxValue
    ''' to Int32.MinValue after about 24.9 days of uptime. A previous reading greater than the
    ''' current one marks that wrap, and the program restarts itself. Example: the previous reading
    ''' is 2147483000 and one second later the count reads about -2147483296, which is smaller, so
    ''' the restart branch runs. Otherwise the current count is stored for the next tick.
    ''' </summary>
    Private Sub TAcumTiempoSysOp_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TAcumTiempoSysOp.Elapsed
        If TiempoSysOpAnt > Environment.TickCount Then
            Dim XMLConf As New MxCL_ConfXML(FileConf) 'CODIGO NUEVO SE AGREGO DIM 
            ' Apaga el Timer
            oProcesos.ApagarTimer()
            XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
            XMLConf.EscribirLog(DirLog, "Se Reinicio la aplicación por exceso de tiempo de encendido.", 1)
            XMLConf.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
            FechaHoraReinicio = Nothing
            ValidaFechaHoraReinicio = False
            ' Shell starts the launcher minimized with focus, and End terminates this process at
            ' once. The Catch therefore runs only if Shell throws, for example when the executable
            ' is missing.
            Try
                'Se Abre otra instancia y se cierrra el proceso actual.

                Shell("""" & IO.Path.Combine(DirWork, "RunAppBioSign.exe") & """ -Run", vbMinimizedFocus)
                End
            Catch ex As Exception
                XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
                XMLConf.EscribirLog(DirLog, "Error en el reinicio la aplicación por exceso de tiempo de encendido. ", 1)
                XMLConf.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
                XMLConf.EscribirLog(DirLog, "No se Reinicio Aplicación", 1)
                ' Set before Application.Exit so the forms' Closing handlers let the shutdown
                ' through.
                SalidaDeAplicacion = True
                Application.Exit()
            End Try
        Else
            TiempoSysOpAnt = Environment.TickCount
        End If

    End Sub

    ''' <summary>
    ''' Performs three independent checks in order on each tick: a wall-clock jump, a scheduled
    ''' remote restart and a forced update. A new MxCL_ConfXML is created on each tick for writing
    ''' the log.
    ''' </summary>
    Private Sub THoraControl_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles THoraControl.Elapsed
        '0.26
        Dim XMLConf As New MxCL_ConfXML(FileConf) 'CODIGO NUEVO SE AGREGO DIM 
        ' FhMaqAnt starts as Nothing (Date.MinValue), so the first tick only records the current
        ' time.
        If FhMaqAnt = Nothing Then
            FlagFhMaqAnt = False
            FhMaqAnt = Now()
        Else
            ' Ticks are about 2 seconds apart, so a gap of more than 120 seconds in either
            ' direction means the machine slept or the clock was changed. Example: last tick
            ' 10:00:00 and this tick 10:03:00 gives 180. Setting the clock back five minutes gives
            ' -300, whose absolute value is 300. Both cases restart. The timers are stopped first
            ' so no further ticks run during the restart.
            If Math.Abs(DateDiff(DateInterval.Second, Now(), FhMaqAnt)) > 120 Then
                THoraControl.Stop()
                oProcesos.ApagarTimer()
                XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
                XMLConf.EscribirLog(DirLog, "Se detecto que el computador se Suspendio, Hiberno o", 1)
                XMLConf.EscribirLog(DirLog, "se intento una manipulación de la hora por lo tanto", 1)
                XMLConf.EscribirLog(DirLog, "se reinicio la aplicación.", 1)
                'Se Abre otra instancia y se cierrra el proceso actual.
                Try
                    Shell("""" & IO.Path.Combine(DirWork, "RunAppBioSign.exe") & """ -Run", vbMinimizedFocus)
                    End
                Catch ex As Exception
                    XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
                    XMLConf.EscribirLog(DirLog, "Error en la Deteccion Hibernacion ", 1)
                    XMLConf.EscribirLog(DirLog, "No se reinicio Aplicacion", 1)
                    THoraControl.Start()
                    oProcesos.EncenderTimer()
                End Try
            End If
            ' Reached only when no restart happened or the restart failed, so the next comparison
            ' starts from this tick.
            FhMaqAnt = Now()
        End If


        ' Compares against FechaHoraReal() rather than Now, and fires once the scheduled moment
        ' has been reached or passed.
        If ValidaFechaHoraReinicio = True Then
            If FechaHoraReinicio <= FechaHoraReal() Then
                THoraControl.Stop()
                ' Apaga el Timer
                oProcesos.ApagarTimer()
                XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1) 'CODIGO NUEVO SE AGREGO DIM 
                XMLConf.EscribirLog(DirLog, "Se Reinicio Remotamente la aplicación.", 1)
                XMLConf.EscribirLog(DirLog, "Hora Programada Reinicio: " & FechaHoraReinicio, 1)
                XMLConf.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
                ' Kept in a local because the fields are cleared before the attempt, and the error
                ' log still needs the scheduled time.
                Dim FechaProgramadaReinicio As Date = FechaHoraReinicio
                FechaHoraReinicio = Nothing
                ValidaFechaHoraReinicio = False

                Try
                    'Se Abre otra instancia y se cierrra el proceso actual.
                    Shell("""" & IO.Path.Combine(DirWork, "RunAppBioSign.exe") & """ -Run", vbMinimizedFocus)
                    End
                Catch ex As Exception
                    XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1) 'CODIGO NUEVO SE AGREGO DIM 
                    XMLConf.EscribirLog(DirLog, "Error en el reinicio Remoto ", 1)
                    XMLConf.EscribirLog(DirLog, "Hora Programada Reinicio: " & FechaProgramadaReinicio, 1)
                    XMLConf.EscribirLog(DirLog, "Hora Aplicación         : " & FechaHoraReal(), 1)
                    XMLConf.EscribirLog(DirLog, "No se Reinicio Aplicación", 1)
                    FechaHoraReinicio = Nothing
                    ValidaFechaHoraReinicio = False
                    THoraControl.Start()
                    oProcesos.EncenderTimer()
                End Try
            End If
        End If

        ' Forced update path. Both timers are stopped first, and FlagForzarUp is cleared before
        ' the attempt so a later tick does not start it again. On failure the flag stays cleared
        ' and the timers are started again.
        If FlagForzarUp Then
            Dim Path_UpExe As String
            Dim Version_Up As String = XMLConf.VersionUpgrade
            Path_UpExe = DirWork & "\Update\" & Version_Up & "\Zip\" & "SetupBioSign.zip"
            THoraControl.Stop()
            ' Apaga el Timer
            oProcesos.ApagarTimer()

            XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1) 'CODIGO NUEVO SE AGREGO DIM 
            XMLConf.EscribirLog(DirLog, "Se procede a la Instalacion Automatica de la aplicacion.", 1)
            XMLConf.EscribirLog(DirLog, "Version Instalada  : " & VersionSW, 1)
            XMLConf.EscribirLog(DirLog, "Version a Instalar : " & XMLConf.VersionUpgrade, 1)
            FlagForzarUp = False
            Try
                ' oProcesos is replaced with a new MxCl_Procesos before the update is started
                ' through it.
                oProcesos = New MxCl_Procesos()
                oProcesos.frmActualizador_Actualizar()
            Catch ex As Exception
                XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
                XMLConf.EscribirLog(DirLog, "Error al tratar de Forzar la Actualizacion ", 1)
                XMLConf.EscribirLog(DirLog, "Version Instalada  : " & VersionSW, 1)
                XMLConf.EscribirLog(DirLog, "Version a Instalar : " & XMLConf.VersionUpgrade, 1)
                XMLConf.EscribirLog(DirLog, "No se Actualizo la Acplicacion", 1)
                FlagForzarUp = False
                THoraControl.Start()
                oProcesos.EncenderTimer()
            End Try

        End If
        XMLConf = Nothing
    End Sub

    ''' <summary>
    ''' Starts pathSoftInstall through the shell with three space-separated arguments: the source
    ''' folder, the application name and the version. Spaces inside the source folder are replaced
    ''' with "*" so the folder travels as a single argument. Close releases the handle without
    ''' waiting for the started process.
    ''' </summary>
    Private Function SetupBioUp_OnFly(ByVal pathSoftInstall As String, ByVal pathDirSource As String, _
                                       ByVal AppBiosign As String, ByVal AppVersion As String)

        Dim Proceso_SetupBioUp_OnFly As New System.Diagnostics.Process
        Proceso_SetupBioUp_OnFly.StartInfo.FileName = pathSoftInstall
        Proceso_SetupBioUp_OnFly.StartInfo.UseShellExecute = True
        With Proceso_SetupBioUp_OnFly.StartInfo
            .Arguments = Replace(pathDirSource.Trim, " ", "*") & " " & AppBiosign.Trim & " " & AppVersion.Trim
        End With
        Proceso_SetupBioUp_OnFly.Start()
        Proceso_SetupBioUp_OnFly.Close()
        Proceso_SetupBioUp_OnFly = Nothing

    End Function
    'EXPORTACION

    Public Sub RenderTablaAFormatoExcel(ByVal table As DataTable, ByVal saveAsFile As String)
        Dim stringWriter As StringWriter
        If CType(table.Rows.Count.ToString(), Double) + 1 < 65536 Then
            stringWriter = New StringWriter()
        Else

        End If
    End Sub
    ''' <summary>
    ''' Runs a Jet SQL query on an already open connection and returns the aliased columns below,
    ''' one row per undeleted event at or after fecha_consulta. Returns Nothing when the connection
    ''' is not open or the query throws.
    ''' </summary>
    Public Function traer_datosExportarAccess(ByVal fecha_consulta As Date, ByRef objConeccion As System.Data.OleDb.OleDbConnection, Optional ByRef objTrans As OleDbTransaction = Nothing) As DataTable
        Dim resultados As DataTable
        Try

            If objConeccion.State = Data.ConnectionState.Open Then
                resultados = New DataTable


                ' FECHA_MARCACION takes the first non-null of MX13_FH1 to FH4, and HORA_MARCACION
                ' takes the last non-null, scanning FH4 down to FH1. Example: FH1 null, FH2 08:05,
                ' FH3 null and FH4 17:30 give the date of FH2 and the time 17:30. That first
                ' non-null value, or '' when all four are null, is compared with the parameter.
                ' TURNO_MARCACION is filled only from a shift whose FECHAELIMINACION is null.
                Dim Sqlstr As String = " SELECT " & _
                                        "(SELECT FORMAT(MX07_SUCURSAL.[MX07_NOMBRE],'@') FROM MX07_SUCURSAL                      " & _
                                         "WHERE MX07_SUCURSAL.MX07_ID=MX13_REG_EVENTO.MX07_IDSUCURSAL)                                                        " & _
                                         "AS SUCURSAL_MARCACION, " & _
                                         "MX01_PERSONAL.Mx01_CodEmpleado AS CODIGO_EMPLEADO,                                    " & _
                                         "IIF(MX01_PERSONAL.MX01_APEPAT IS NULL,' ',MX01_PERSONAL.MX01_APEPAT)+' ' +        " & _
                                         "IIF(MX01_PERSONAL.MX01_APEMAT IS NULL,' ',MX01_PERSONAL.MX01_APEMAT)+',' +        " & _
                                         "MX01_PERSONAL.MX01_NOMBRE AS nombre_empleado,                                    " & _
                                         "MX01_PERSONAL.MX01_RUT AS RUT_EMPLEADO,                                       " & _
                                         "(SELECT MX04_TURNO.MX04_NOMBRE FROM MX04_TURNO                                         " & _
                                         "WHERE MX04_TURNO.MX04_ID=MX13_REG_EVENTO.MX04_IDTURNO AND                           " & _
                                         "MX04_TURNO.FECHAELIMINACION IS NULL) AS TURNO_MARCACION,       " & _
                                         "FORMAT(IIF(MX13_REG_EVENTO.MX13_FH1 is null,                                         " & _
                                         "IIF(MX13_REG_EVENTO.MX13_FH2 is null,                                         " & _
                                         "IIF(MX13_REG_EVENTO.MX13_FH3 is null,                                         " & _
                                         "IIF(MX13_REG_EVENTO.MX13_FH4 is null,'',MX13_REG_EVENTO.MX13_FH4),                                                " & _
                                         "MX13_REG_EVENTO.MX13_FH3)    ,                                                " & _
                                         "MX13_REG_EVENTO.MX13_FH2)    ,              " & _
                                         "MX13_REG_EVENTO.MX13_FH1),'DD/MM/YYYY') AS FECHA_MARCACION,   " & _
                                         "FORMAT(IIF(MX13_REG_EVENTO.MX13_FH4 is null,                                         " & _
                                         "IIF(MX13_REG_EVENTO.MX13_FH3 is null,                                         " & _
                                         "IIF(MX13_REG_EVENTO.MX13_FH2 is null,                                         " & _
                                         "IIF(MX13_REG_EVENTO.MX13_FH1 is null,'',MX13_REG_EVENTO.MX13_FH1),                                                " & _
                                         "MX13_REG_EVENTO.MX13_FH2)    ,                                                " & _
                                         "MX13_REG_EVENTO.MX13_FH3)    ,              " & _
                                         "MX13_REG_EVENTO.MX13_FH4),'HH:MM') AS HORA_MARCACION,   " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH1_TURNO,'HH:MM') AS ENTRADA_TURNO_MARCACION,    " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH2_TURNO,'HH:MM') AS SALIDACOL_TURNO_MARCACION,  " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH3_TURNO,'HH:MM') AS ENTRADACOL_TURNO_MARCACION, " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH4_TURNO,'HH:MM') AS SALIDA_TURNO_MARCACION,      " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH1_REAL,'HH:MM') AS ENTRADA_REAL_MARCACION,      " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH2_REAL,'HH:MM') AS SALIDACOL_REAL_MARCACION,    " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH3_REAL,'HH:MM') AS ENTRADACOL_REAL_MARCACION,   " & _
                                         "FORMAT(MX13_REG_EVENTO.MX13_FH4_REAL,'HH:MM') AS SALIDA_REAL_MARCACION        " & _
                                       "FROM MX13_REG_EVENTO, MX01_PERSONAL                                          " & _
                                       "WHERE  MX13_REG_EVENTO.MX01_ID=MX01_PERSONAL.MX01_ID AND                      " & _
                                       "MX13_REG_EVENTO.FECHAELIMINACION IS NULL AND                                  " & _
                                             "IIF(MX13_REG_EVENTO.MX13_FH1 is null,IIF(MX13_REG_EVENTO.MX13_FH2 is null,    " & _
                                            "IIF(MX13_REG_EVENTO.MX13_FH3 is null,IIF(MX13_REG_EVENTO.MX13_FH4 is null,        " & _
                                             "'',MX13_REG_EVENTO.MX13_FH4),MX13_REG_EVENTO.MX13_FH3),                          " & _
                                             "MX13_REG_EVENTO.MX13_FH2),MX13_REG_EVENTO.MX13_FH1)>=?                 "
                Dim command As New System.Data.OleDb.OleDbDataAdapter(Sqlstr, objConeccion)
                ' OleDb binds parameters by position, not by name, so this one value fills the
                ' single ? and the name is only a label.
                command.SelectCommand.Parameters.Add("@fechaactualizacion", fecha_consulta).DbType = Data.DbType.Date


                command.Fill(resultados)
                command.Dispose()
                command = Nothing

            End If

        Catch ex As Exception
            resultados = Nothing

        End Try
        Return resultados
    End Function
    ''' <summary>
    ''' Same export for a SQL Server database reached through OleDb, using IsNull and Convert in
    ''' place of Jet's IIF and FORMAT. Its columns match the Access version except that no
    ''' HORA_MARCACION is returned, and a deleted branch row gives '' for SUCURSAL_MARCACION.
    ''' Returns Nothing when the connection is closed or the query throws.
    ''' </summary>
    Public Function traer_datosExportarSQL(ByVal fecha_consulta As Date, ByRef objConeccion As System.Data.OleDb.OleDbConnection, Optional ByRef objTrans As OleDbTransaction = Nothing) As DataTable
        Dim resultados As DataTable
        Try

            If objConeccion.State = Data.ConnectionState.Open Then
                resultados = New DataTable


                ' Style 103 formats dates as dd/mm/yyyy and style 108 formats times as hh:mi:ss. A
                ' substring from position 0 with length 6 keeps the first five characters, so
                ' 08:05:33 becomes 08:05. In the filter, a row with all four marks null falls back
                ' to fechaactualizacion. The (nolock) hints read the lookup tables without taking
                ' shared locks.
                Dim Sqlstr As String = " Select " & _
                                       "IsNull((Select mxs.mx07_nombre From mx07_sucursal mxs (nolock)                             " & _
                                       "Where mxs.mx07_id=mx13.mx07_idsucursal and                  " & _
                                       "mxs.fechaeliminacion is null),'') as SUCURSAL_MARCACION,  " & _
                                       "mx01.Mx01_CodEmpleado as CODIGO_EMPLEADO,                               " & _
                                       "IsNull(mx01.mx01_apepat,'')+' '+IsNull(mx01.mx01_apemat,'')+ ','+       " & _
                                       "IsNull(mx01.mx01_nombre,'') as nombre_empleado,                         " & _
                                       "mx01.mx01_rut as RUT_EMPLEADO,                                          " & _
                                       "IsNull((Select mxt.mx04_nombre From mx04_turno mxt (nolock)                                  " & _
                                       "Where mxt.mx04_id=mx13.mx04_idturno and                         " & _
                                       "mxt.fechaeliminacion is null),'') as TURNO_MARCACION	          ,      " & _
                                       "Convert(varchar,IsNull(mx13.mx13_fh1,IsNull(mx13.mx13_fh2,                              " & _
                                       "IsNull(mx13.mx13_fh3,IsNull(mx13.mx13_fh4,'')))),103) as FECHA_MARCACION,    " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh1_turno,108),0,6),'') as ENTRADA_TURNO_MARCACION,       " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh2_turno,108),0,6),'') as SALIDACOL_TURNO_MARCACION,     " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh3_turno,108),0,6),'') as ENTRADACOL_TURNO_MARCACION	,   " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh4_turno,108),0,6),'') as SALIDA_TURNO_MARCACION,        " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh1_real,108),0,6),'')  as  ENTRADA_REAL_MARCACION,       " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh2_real,108),0,6),'')  as  SALIDACOL_REAL_MARCACION,     " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh3_real,108),0,6),'')  as  ENTRADACOL_REAL_MARCACION,    " & _
                                       "IsNull(substring(convert(varchar,mx13.mx13_fh4_real,108),0,6),'')  as  SALIDA_REAL_MARCACION         " & _
                                       "From MX13_Reg_Evento mx13                                                    " & _
                                       "inner join mx01_personal mx01                                                " & _
                                       "on mx13.mx01_id=mx01.mx01_id                                                 " & _
                                       "Where mx13.fechaeliminacion is null and                                       " & _
                                       "IsNull(mx13.mx13_fh1,IsNull(mx13.mx13_fh2,IsNull(mx13.mx13_fh3,               " & _
                                       "IsNull(mx13.mx13_fh4,mx13.fechaactualizacion)))) >=  ?               "

                Dim command As New System.Data.OleDb.OleDbDataAdapter(Sqlstr, objConeccion)
                command.SelectCommand.Parameters.Add("@fechaactualizacion", fecha_consulta).DbType = Data.DbType.Date


                command.Fill(resultados)
                command.Dispose()
                command = Nothing

            End If

        Catch ex As Exception
            resultados = Nothing

        End Try
        Return resultados
    End Function

    ''' <summary>
    ''' Launches Nombre_AplicacionEjecutar.exe from the folder of the running process named
    ''' Nombre_AplicacionEjecutandose, passing TipoEjec as arguments when it is not empty. Returns
    ''' True only when the start call was made. Returns False when no such process is running or the
    ''' start throws; in the latter case the path and the exception are logged.
    ''' </summary>
    Public Function Lanzar_AppReparadorBD(ByVal Nombre_AplicacionEjecutar As String, ByVal Nombre_AplicacionEjecutandose As String, _
                                         Optional ByVal TipoEjec As String = "") As Boolean
        Dim XMLConf As New MxCL_ConfXML(FileConf)
        Dim Proceso As Diagnostics.Process
        Dim ProcesoInfo As ProcessStartInfo
        Dim DirectorioAppValidar As String
        Dim RutaEjecutableAValidar As String
        Lanzar_AppReparadorBD = False
        Try

            Proceso = New Diagnostics.Process
            RutaEjecutableAValidar = Obtener_RutaApp(Nombre_AplicacionEjecutandose)
            If RutaEjecutableAValidar.Trim <> "" Then
                DirectorioAppValidar = Path.GetDirectoryName(RutaEjecutableAValidar)
                ProcesoInfo = New ProcessStartInfo
                ProcesoInfo.WorkingDirectory = DirectorioAppValidar
                ' With UseShellExecute False the executable is started directly, and
                ' WorkingDirectory makes its relative paths resolve in that same folder.
                ProcesoInfo.UseShellExecute = False
                ProcesoInfo.FileName = Path.Combine(DirectorioAppValidar, Nombre_AplicacionEjecutar & ".exe")
                If TipoEjec <> "" Then ProcesoInfo.Arguments = TipoEjec
                '-SUPERVISION 

                Diagnostics.Process.Start(ProcesoInfo)
                ProcesoInfo = Nothing
                Lanzar_AppReparadorBD = True
            End If
            Proceso.Close()
            Proceso.Dispose()
            Proceso = Nothing
        Catch ex As Exception
            XMLConf.EscribirLog(DirLog, "No se pudo lanzar aplicacion : " & RutaEjecutableAValidar, 1)
            XMLConf.EscribirLog(DirLog, "Ex : " & ex.ToString, 1)
            Lanzar_AppReparadorBD = False
        End Try

    End Function

    ''' <summary>
    ''' Returns the full executable path of the first running process whose name matches
    ''' Nombre_Aplicacion without regard to case, or "" when none matches. ProcessName carries no
    ''' .exe extension, so the name must be passed without it.
    ''' </summary>
    Public Function Obtener_RutaApp(ByVal Nombre_Aplicacion As String) As String
        Dim XMLConf As New MxCL_ConfXML(FileConf)
        Dim RutaApp As String = ""

        Dim Proceso As New Diagnostics.Process
        For Each p As Diagnostics.Process In Diagnostics.Process.GetProcesses
            Try
                ' Reading a process's details can throw for processes this one may not inspect.
                ' Such a process is logged and skipped, and the search continues.
                If UCase(p.ProcessName) = Nombre_Aplicacion.ToUpper Then
                    XMLConf.EscribirLog(DirLog, "Process FileName : " & p.MainModule.FileName, 1)
                    ' Example: looking for RunAppBioSign under Mono, the main module is the
                    ' runtime file, which does not end in RUNAPPBIOSIGN.EXE, so the result becomes
                    ' DirWork joined with RunAppBioSign.exe.
                    RutaApp = p.MainModule.FileName
                    ' Under Mono the main module is the runtime, not the program: then its own file.
                    If Not RutaApp.ToUpper.EndsWith(Nombre_Aplicacion.ToUpper & ".EXE") Then RutaApp = Path.Combine(DirWork, Nombre_Aplicacion & ".exe")
                    Exit For
                End If
            Catch ex As Exception
                XMLConf.EscribirLog(DirLog, "------------------------------------------------------", 1)
                XMLConf.EscribirLog(DirLog, "Error 141 - Proceso desconocido .ProcessName " & ex.ToString, 1)
            End Try

        Next
        Proceso.Close()
        Proceso.Dispose()
        Proceso = Nothing
        Return RutaApp

    End Function

    ''' <summary>
    ''' Returns True only when Carpeta_Ejecutable exists and directly holds a file, not one in a
    ''' subfolder, whose name equals Nombre_AplicacionConExtension without regard to case. A missing
    ''' folder gives False.
    ''' </summary>
    Public Function Existe_Ejecutable(ByVal Carpeta_Ejecutable As String, ByVal Nombre_AplicacionConExtension As String) As Boolean
        Dim Path_Arch As String
        Existe_Ejecutable = False

        If Directory.Exists(Carpeta_Ejecutable) Then
            For Each Path_Arch In System.IO.Directory.GetFiles(Carpeta_Ejecutable)
                If System.IO.Path.GetFileName(Path_Arch).ToUpper = Nombre_AplicacionConExtension.ToUpper Then
                    Existe_Ejecutable = True
                    Exit For
                End If
            Next

        End If

    End Function

    ''' <summary>
    ''' Appends a timestamped line to Log.txt inside Ruta, creating the folder when it is missing.
    ''' NivelLog is fixed at 1, so the level test always passes and every call writes, whatever
    ''' Nivel is.
    ''' </summary>
    Public Sub EscribirLogAux(ByVal Ruta As String, ByVal Evento As String, Optional ByVal Nivel As Integer = 1)
        Dim archivolog
        Dim NivelLog As Long = 1
        Dim FlagRota As Boolean
        archivolog = Ruta & "\Log.txt"
        'Nivel = 2 es redundante; nivel = 1 timbrar
        Try
            If (NivelLog = 2 And Nivel = 2) Or NivelLog = 1 Then
                'revisa si el tamaño del archivo supera 3 megas si es asi borra el archivo
                FlagRota = False
                If File.Exists(archivolog) Then
                    ' Size rotation: once the file exceeds 3042000 bytes it is deleted, and the
                    ' new file begins with a line noting the rotation.
                    If FileLen(archivolog) > 3042000 Then
                        File.Delete(archivolog)
                        FlagRota = True
                    End If
                End If
                ' The folder is created before AppendText, which fails on a missing folder;
                ' AppendText creates the file itself.
                IO.Directory.CreateDirectory(Ruta)
                Dim sw As StreamWriter = File.AppendText(archivolog)
                If FlagRota = True Then
                    sw.WriteLine(Now.ToString & ": " & "Se ha rotado el Archivo de Log Automaticamente")
                End If
                ' An Evento starting with "-" is written as a fixed separator line. Any error is
                ' discarded by the empty Catch, so logging never raises an error to the caller.
                If Not Evento.StartsWith("-") Then
                    sw.WriteLine(Now.ToString & ": " & Evento)
                Else
                    sw.WriteLine(Now.ToString & ": " & "-----------------------------------------------------------------------")
                End If
                sw.Close()
                sw = Nothing
            End If

        Catch
        End Try

    End Sub
    ''' <summary>
    ''' Copies ArchivoAntiguo over ArchivoNuevo and marks the copy Hidden. Does nothing when the
    ''' source is missing.
    ''' </summary>
    Public Sub CopiaArchivo(ByVal ArchivoAntiguo As String, ByVal ArchivoNuevo As String)
        If File.Exists(ArchivoAntiguo) Then
            If File.Exists(ArchivoNuevo) Then
                ' File.Copy with overwrite fails on a read-only destination, so the existing
                ' file's attributes are reset to Normal first.
                File.SetAttributes(ArchivoNuevo, FileAttributes.Normal)
            End If
            File.Copy(ArchivoAntiguo, ArchivoNuevo, True)
            ' SetAttributes replaces all attributes, so the copy ends up with Hidden alone,
            ' whatever attributes the source carried.
            File.SetAttributes(ArchivoNuevo, FileAttributes.Hidden)
        End If
    End Sub

End Module
