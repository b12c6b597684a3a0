Imports System.Data.OleDb
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ControlChars
Imports System.Web.Mail

Module MxFc_Generales

    '****************************************************************************
    '*NOMBRE: Existe_Punto_Configurado
    '*DESCRIPCION:Indica si el archivo XML tiene un punto configurado
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function Existe_Punto_Configurado(ByVal RutalArchivoXML As String) As Boolean
        ' If IDPUNTO is not a direct child of the root element, ExtraerValoresXML returns Nothing
        ' and the result is False, the same as for a present but blank element.
        Dim valor_punto As String
        valor_punto = ExtraerValoresXML(RutalArchivoXML, "IDPUNTO")
        If valor_punto Is Nothing OrElse valor_punto.Trim = "" Then
            Return False
        Else
            Return True
        End If
    End Function

    '****************************************************************************
    '*NOMBRE: ExtraerValoresXML
    '*DESCRIPCION:Obtiene el valor de una llave del archivo XML
    '*RETORNO: String
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function ExtraerValoresXML(ByVal RutaArchivoXML As String, ByVal Key As String) As String


        'Funcion que retorna el Valor de acuerdo al Key
        Dim doc As New XmlDocument
        ' A missing or malformed file throws from Load; nothing here catches it.
        doc.Load(RutaArchivoXML)
        Dim nNode As XmlNode

        ' Only direct children of the root element are searched, and the first with a matching
        ' name wins. If none matches, the function returns Nothing.
        For Each nNode In doc.DocumentElement.ChildNodes
            If nNode.Name = Key Then
                ' An empty element has no child and yields "". Otherwise only the first child node
                ' is read, so text after a nested element or comment is ignored.
                If nNode.ChildNodes(0) Is Nothing Then
                    ExtraerValoresXML = ""
                Else
                    ExtraerValoresXML = nNode.ChildNodes(0).InnerText
                End If
                Exit For
            End If
        Next


    End Function

    '****************************************************************************
    '*NOMBRE: ValidaEstructura
    '*DESCRIPCION:Valida la estructura del archivo XML de configuracion
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function ValidaEstructura(ByVal RutalArchivoXML As String) As Boolean

        Dim doc As New XmlDocument
        ' Returns False on any failure. The outer Catch covers reading the file; the inner one
        ' covers anything thrown while building config or calling SQW.
        ValidaEstructura = False
        Try
            doc.Load(RutalArchivoXML)
            Try
                Dim config As New MxStdBioSign.MxCL_ConfXML(RutalArchivoXML)
                config.SQW(Mx_Def_Generales.FileConf)
                ValidaEstructura = True
            Catch ex As Exception
                'falla en la estructura del documento XML
                ValidaEstructura = False
            End Try
        Catch ex As Exception
            'falla la lectura del archivo XML
            ValidaEstructura = False
        End Try

    End Function

    '****************************************************************************
    '*NOMBRE: Valida_Impresora
    '*DESCRIPCION:Valida el valor de la impresora en el archivo XML
    '*RETORNO: Null
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Sub Valida_Impresora(ByVal RutalArchivoXML As String)

        Call Mx_Def_Generales.Valida_Valores_XML(RutalArchivoXML, "IMPRESORA")

    End Sub

    '****************************************************************************
    '*NOMBRE: Utc_Cliente
    '*DESCRIPCION:Obtiene la diferencia horaria del cliente respecto a UTC
    '*RETORNO: Ticks
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function Utc_Cliente()
        ' The offset is in 100 ns ticks and is taken for the current moment, so daylight saving
        ' changes are included. UTC-5 gives -5 × 36,000,000,000 = -180,000,000,000. There is no As
        ' clause, so the Long comes back as Object.
        Dim Now1 As DateTime = DateTime.Now
        '   En CAMBIOS DE HORA DE VERANO
        Return TimeZone.CurrentTimeZone.GetUtcOffset(Now1).Ticks
    End Function

    '****************************************************************************
    '*NOMBRE: FechaHoraReal
    '*DESCRIPCION:Calcula la fecha y hora actual a partir del inicio de la aplicacion
    '*RETORNO: DateTime
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function FechaHoraReal() As DateTime

        ' The current time is rebuilt as FechaHoraInicioApp plus the milliseconds
        ' Environment.TickCount has counted since TiempoMsSysOp, so later changes to the system
        ' clock do not move it. TickCount is a signed 32-bit count that wraps from 2147483647 to
        ' -2147483648 after about 24.9 days; the four branches cover each sign pair.
        Dim TiempoMsNow, Tendido As Long
        'Si por causa del Admon. de Energía del SO el reloj del sistema fue atrazado, Iniciará "ATRAZADO" y quitaremos al reloj ese tiempo que se atraso
        'Si es Wordst Case y por causa del Admon. de Rnergía se salga mas de 2147483648ms entonces se tendrá que sumar desde 0 hasta el contador actual mas el tiempo restante hasta llegar a 2147483648
        If Mx_Def_Generales.FechaHoraInicioApp <> Nothing Then
            TiempoMsNow = System.Environment.TickCount()
            ' If either count is exactly 0, no branch matches and Tendido stays 0, so the start
            ' time itself is returned. Only one wrap is accounted for, so elapsed time beyond a
            ' full 2^32 ms cycle, about 49.7 days, cannot be told apart.
            If Mx_Def_Generales.TiempoMsSysOp < 0 And TiempoMsNow > 0 Then
                ' Start -10, now 5 gives 2147483647 + 5 - 2147483638 = 14.
                Tendido = 2147483647 + TiempoMsNow - (Mx_Def_Generales.TiempoMsSysOp - (-2147483648))
            ElseIf Mx_Def_Generales.TiempoMsSysOp < 0 And TiempoMsNow < 0 Then
                Tendido = TiempoMsNow - Mx_Def_Generales.TiempoMsSysOp
            ElseIf Mx_Def_Generales.TiempoMsSysOp > 0 And TiempoMsNow > 0 Then
                Tendido = TiempoMsNow - Mx_Def_Generales.TiempoMsSysOp
            ElseIf Mx_Def_Generales.TiempoMsSysOp > 0 And TiempoMsNow < 0 Then
                ' The counter wrapped once. Start 2147483640, now -2147483640 gives 2147483647 + 8
                ' - 2147483640 = 15.
                Tendido = 2147483647 + (TiempoMsNow - (-2147483648)) - Mx_Def_Generales.TiempoMsSysOp
            End If

            FechaHoraReal = Mx_Def_Generales.FechaHoraInicioApp.AddMilliseconds(Tendido)
        Else
            FechaHoraReal = Nothing
        End If
    End Function

    '****************************************************************************
    '*NOMBRE: Agregar_Campo
    '*DESCRIPCION:Agrega una columna de tipo bit a la tabla si no existe
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function Agregar_Campo(ByVal Tabla As String, ByVal Columna As String, ByRef Conexion_SQL As OleDbConnection) As Boolean

        ' True only when the column was missing and has just been created. An existing column and
        ' any exception both give False, so callers cannot tell them apart. The new column is bit
        ' NOT NULL DEFAULT 0.
        Agregar_Campo = False

        Try

            Dim estructura As New MxCl_Estructura(Conexion_SQL)

            ' Verificando si existe la columna
            If Not (estructura.ExisteColumna(Tabla, Columna)) Then

                ' **************************************************************************************
                ' Crear Columnas
                ' **************************************************************************************
                estructura.CrearColumna(Tabla, Columna, "bit not null default 0 ")

                Agregar_Campo = True
            End If

            estructura = Nothing

        Catch ex As Exception

            Agregar_Campo = False

        End Try

    End Function


    '****************************************************************************
    '*NOMBRE: ValidarProcesoUnico2
    '*DESCRIPCION:Verifica que la aplicacion no se este ejecutando mas de una vez
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function ValidarProcesoUnico2(ByVal FileConf As String) As Boolean
        Dim cerrar As Boolean
        cerrar = False
        Dim Conf As Boolean
        Conf = True

        Dim p As System.Diagnostics.Process
        Dim ProcessID As Long
        ProcessID = System.Diagnostics.Process.GetCurrentProcess.Id
        ' GetProcessesByName includes this process, so a length above 1 means at least one other
        ' process with the same name, whatever program it belongs to.
        Dim proces() As System.Diagnostics.Process = MxStdBioSign.ProcesosPorNombre(System.Diagnostics.Process.GetCurrentProcess.ProcessName)

        If proces.Length > 1 Then
            Dim appconfxml As New MxStdBioSign.MxCL_ConfXML(FileConf)
            appconfxml.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
            appconfxml.EscribirLog(Mx_Def_Generales.DirLog, "Se detecto que la aplicacion se ha intentado iniciar por mas de una vez", 1)
            appconfxml.EscribirLog(Mx_Def_Generales.DirLog, "Se procedera a iniciar el Runapp " & Date.Now, 1)
            appconfxml.EscribirLog(Mx_Def_Generales.DirLog, "------------------------------------------------------", 1)
            appconfxml = Nothing

            Conf = False
        End If

        ' False signals that another copy was found; nothing here stops either process.
        Return Conf

    End Function

    '****************************************************************************
    '*NOMBRE: ValidarProcesoUnico_TelraVan
    '*DESCRIPCION:Verifica si ya existe otra instancia de BioSign en funcionamiento
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function ValidarProcesoUnico_TelraVan(ByVal FileConf As String) As Boolean

        Dim Conf As Boolean
        Dim p As System.Diagnostics.Process
        Dim ProcessID As Long
        Dim TerminarProceso As Boolean

        Conf = True

        'Obtener el ID del proceso actual
        Dim appconfxml As New MxStdBioSign.MxCL_ConfXML(FileConf)

        Dim proces() As System.Diagnostics.Process
        Try
            ProcessID = System.Diagnostics.Process.GetCurrentProcess.Id
            proces = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName)
        Catch ex As Exception
            ' If listing processes throws, the check is skipped and the function returns True.
            TerminarProceso = True
        End Try
        If TerminarProceso = False Then
            'Si se encuentra mas de un proceso de BioSign activo se registra en el log
            Try
                If proces.Length > 1 Then
                    appconfxml.EscribirLog(Mx_Def_Generales.DirLog, "Se ha detectado que BioSign ya se encuentra en funcionamiento", 1)
                    ' Logs this process's own id.
                    appconfxml.EscribirLog(Mx_Def_Generales.DirLog, "por lo que se apagaran el proceso : " & ProcessID.ToString, 1)
                    Conf = False
                End If
            Catch ex As Exception
                'Proceso de cierre forzado
                MsgBox("No fue posible terminar el funcionamiento de las otras instalancias abiertas de BioSign" & Chr(13) & "Por favor termine la aplicación BioSign a través del administrador de tareas." & Chr(13) & "El programa no puede iniciase hasta que esten cerradas todas las otras instanacias abiertas.", MsgBoxStyle.Critical, "Error al cerrar otras instalancias de BioSign")
                ' The End statement that follows stops the whole application right after the
                ' message box.
                appconfxml.EscribirLog(Mx_Def_Generales.DirLog, "No fue posible terminar el funcionamiento de las otras instalancias abiertas de BioSign", 1)
                End
            End Try
        End If
        appconfxml = Nothing

        Return Conf

    End Function

End Module
