' Handles one biometric or password clock-in on the display form and the bookkeeping that follows
' it. Bloque_Inicial resolves the person and records a failed attempt for unknown, blocked or
' absent people. It throttles repeat marks through control_Sensor, which shows a wait message
' through Msg_Intento. In normal mode it then probes the date web service, synchronises when a
' host answers and runs Ejecucion_Algoritmos; in verification-only mode it stores a not-assigned
' record instead. Generar_PostMarcacion writes the chosen mark time into an existing event record,
' and two System.Timers handlers keep the status icons and the clock display current.
#Region "Librerias"

Imports System
Imports System.Threading
Imports System.Data
Imports System.Data.OleDb
Imports AUTENTIA32LITE
Imports System.Security.Cryptography
Imports System.Collections
Imports System.Windows.Forms
Imports FennoFen.MxFc_Generales
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Timers
#End Region

Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

#Region "Declaraciones Globales"

#Region "Variables para la rutina principal"

#End Region
#End Region
#Region "Timers Global"
#End Region
#Region "Declaraciones Globales para la Marcacion"

#End Region
#Region "Inicializacion de Variables bloque 500Hz"
    ''' <summary>
    ''' Takes the person from Id_PersonaClave when FlagMarcacionClave is set, otherwise from a
    ''' lookup of Rut_Persona. It stores the id in the shared IdPersona and the loaded record in
    ''' Me.objPersonal, then ends every path with a Retorna_MSG code or a throttle message.
    ''' </summary>
    Function Bloque_Inicial(ByRef cnBaseExt As OleDbConnection, Optional ByVal FlagMarcacionClave As Boolean = False, Optional ByVal Id_PersonaClave As Long = 0) As Object

        Dim objSincro As New MxSincronizacion.MxCl_SinEventos(cnBaseExt)
        Dim objPersonal As New MxCL_Personal(cnBaseExt)
        Dim objConf As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim objNoAsign As MxCl_EvntNoAsign

        If FlagMarcacionClave = True Then
            IdPersona = Id_PersonaClave
        Else
            IdPersona = objPersonal.Existe_Rut(Rut_Persona)
        End If

        ' An id of 0 means no match, so the record is loaded and shared with the form only for a
        ' real person.
        If IdPersona <> 0 Then
            objPersonal.LeePersona(IdPersona)
            Me.objPersonal = objPersonal
        End If

        ' The activation timer and FechaHoraActivado are set before any outcome is decided, so
        ' failed and throttled attempts also start them.
        Me.timer_Activacion.Start()

        FechaHoraActivado = FechaHoraReal()

        ' Unknown people are stored as a failed event with person id 0, and the J1 code is shown.
        If IdPersona = 0 Then
            Dim MxCl_RegAFallido As New MxCl_EvnFallido(cnBaseExt)
            Dim Buscar_RefSuc As New MxCl_Punto(cnBaseExt)
            MxCl_RegAFallido.Fecha_Server = FechaHoraReal()
            MxCl_RegAFallido.FechaHoraServer = FechaHoraServer
            MxCl_RegAFallido.agregar_RegFallidos(0, objConf.IDCliente, objConf.IDPunto, objPersonal.idSucursal, 0, FechaHoraReal(), Nothing)

            objConf.EscribirLog(DirLog, "Persona no Reconodida por BioSign", 1)
            MxCl_RegAFallido = Nothing
            Buscar_RefSuc = Nothing

            Retorna_MSG("J1")
        Else

            ' Blocks a second mark by the same person inside Lapso_sensorMarca seconds of
            ' FechaMarcaUlt. The function leaves before any validity check or database write, and
            ' control_Sensor has already shown the remaining wait.
            If control_Sensor(IdPersona, Id_PersonaMarca, FechaHoraReal, Me.FechaMarcaUlt, Me.Lapso_sensorMarca, Me.Evento_MarcaUlt) = False Then
                objConf.EscribirLog(DirLog, "Marca Bloqueada por haber marcado anteriormente dentro de 10 Seg.", 1)
                If IdPersona <> 0 Then
                    objConf.EscribirLog(DirLog, "Nombre Persona Reconocida: " & objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno, 1)
                End If
                Exit Function
            End If

            If IdPersona <> 0 Then
                objConf.EscribirLog(DirLog, "Nombre Persona Reconocida: " & objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno, 1)
                NombrePersona = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno 'Nombre completo de la persona a desplegar
                'Mod_of. 08-03-2019
                AvisoPersona = objPersonal.Aviso
                ' FechaAvisoPersona is overwritten only when the loaded notice date is not empty;
                ' otherwise it keeps its current value.
                If objPersonal.FecAviso = "" Or objPersonal.FecAviso = vbNullString Then
                Else
                    FechaAvisoPersona = objPersonal.FecAviso
                End If
                'Mod_of. 08-03-2019

                If objPersonal.Persona_es_Valida(IdPersona, FechaHoraReal()) = True Then

                    'Si la mmarca se realiza dentro de un periodo de ausencio de la perosnona
                    If objPersonal.Persona_Ausente(IdPersona, FechaHoraReal()) Then
                        ' A mark inside a scheduled absence is stored as a failed event and
                        ' answered with JA, and the function ends without synchronising or running
                        ' the algorithms.
                        Dim MxCl_RegAFallido As New MxCl_EvnFallido(cnBaseExt)
                        MxCl_RegAFallido.Fecha_Server = FechaHoraReal()
                        MxCl_RegAFallido.FechaHoraServer = FechaHoraServer
                        MxCl_RegAFallido.agregar_RegFallidos(0, objConf.IDCliente, objConf.IDPunto, objPersonal.idSucursal, 0, FechaHoraReal(), Nothing)
                        lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                        objConf.EscribirLog(DirLog, "Ausencia Programada", 1)
                        Retorna_MSG("JA") 'Se realiza aquia la funcion para el despliegue de mensaje
                        MxCl_RegAFallido = Nothing
                        Exit Function
                    End If
                    '-------------------------------------------------------------------------------

                    'Revisa Si el cliente configuro la aplicación en Modo Solo Verificacion

                    If objConf.SoloVerifica = 0 Then

                        Dim dir As String = "/WebService/MxWs_ValidadoresFecha.asmx" 'Direccion webService con el que se conecta

                        Dim ConectadoAlWebService As Boolean = False

                        Dim witerate As System.Collections.IEnumerator

                        Dim Ip As String

                        Dim ws As New FennoFen.MxWs_ValidadoresFecha.MxWs_ValidadoresFecha()

                        ' The proxy Timeout is in milliseconds, so each unreachable host costs
                        ' about one second and a list of three dead hosts delays the mark by about
                        ' three seconds.
                        ws.Timeout = 1000

                        Dim xckk As New MxStdBioSign.MxCL_ConfXML(FileConf)
                        Try

                            ' Tries the hosts in the order the enumerator gives them, calling
                            ' TraerFecha as a reachability probe; the first host that answers
                            ' without an exception ends the loop.
                            witerate = xckk.HttpColeccion.GetEnumerator
                            'Para cada instancia del Objeto .HttpColeccion
                            While witerate.MoveNext
                                'Verifico Valor
                                Ip = witerate.Current
                                Try
                                    'Pregunto si esta deponible, con un Try por el tema de los Timeout
                                    ws.Url = "http://" & Ip & dir
                                    ws.TraerFecha()
                                    ConectadoAlWebService = True
                                Catch ex As Exception
                                    ConectadoAlWebService = False
                                End Try
                                'Si es Valido el IF termina el while
                                If ConectadoAlWebService = True Then
                                    Exit While
                                End If
                            End While

                        Finally
                            ' Disposes the enumerator only when its type supports IDisposable.
                            If TypeOf witerate Is IDisposable Then CType(witerate, IDisposable).Dispose()
                        End Try

                        'Libera Memoria espacio
                        xckk = Nothing
                        ws.Dispose()
                        ws = Nothing

                        ' Server synchronisation runs only when a host answered, and an offline
                        ' attempt is just logged. In both cases the next step,
                        ' Ejecucion_Algoritmos, still processes the mark with the local
                        ' connection.
                        If ConectadoAlWebService = True Then
                            objSincro.Sincroniza_EventosServidor(objPersonal.IdPersonal, objPersonal.idSucursal, objPersonal.IdCliente, NumPunto, PassCliente, FileConf)
                        Else
                            objConf.EscribirLog(DirLog, "ERROR SIN CONEXION A WEBSERVICE - Nombre Persona: " & objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno, 1)
                        End If

                        'Introduce 27.09.2014 ---------------------------------------------------------------------------------------------------------
                        Ejecucion_Algoritmos(objPersonal, FechaHoraReal(), cnBaseExt)
                        'Final Introduce 27.09.2014 ---------------------------------------------------------------------------------------------------

                    Else
                        ' Verification-only mode stores a not-assigned record for the person and
                        ' reports VAL; it skips the web service and the algorithms.
                        objNoAsign = New MxCl_EvntNoAsign(cnBaseExt)
                        'Agrega un Registro de Huellas No Asignadas en la Base Local
                        Try
                            ' If the insert throws, the log and the CL code replace the success
                            ' path, so the VAL message is shown only after the row was added.
                            objNoAsign.agregar_Registro(0, objPersonal.IdPersonal, objPersonal.idEmpresa, _
                            objPersonal.idSucursal, objConf.IDCliente, FechaHoraReal, objConf.IDPunto, "")
                            lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                            objConf.EscribirLog(DirLog, "VALIDACION EXITOSA - Nombre Persona Validada Exitosamente: " & objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno, 1)
                            Retorna_MSG("VAL")
                        Catch ex As Exception
                            objConf.EscribirLog(DirLog, "VALIDACION CON PROBLEMA EN BASE - Nombre Persona: " & objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno, 1)
                            Retorna_MSG("CL")
                        End Try
                    End If
                Else
                    ' A person that Persona_es_Valida rejects is stored as a failed event with
                    ' person id 0 and sent to human resources with F1.
                    Dim MxCl_RegAFallido As New MxCl_EvnFallido(cnBaseExt)
                    MxCl_RegAFallido.Fecha_Server = FechaHoraReal()
                    MxCl_RegAFallido.FechaHoraServer = FechaHoraServer
                    MxCl_RegAFallido.agregar_RegFallidos(0, objConf.IDCliente, objConf.IDPunto, objPersonal.idSucursal, 0, FechaHoraReal(), Nothing)
                    lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                    objConf.EscribirLog(DirLog, "Persona Bloqueada o Eliminada", 1)
                    Retorna_MSG("F1")
                    MxCl_RegAFallido = Nothing
                End If
            Else
                Dim MxCl_RegAFallido As New MxCl_EvnFallido(cnBaseExt)
                Dim Buscar_RefSuc As New MxCl_Punto(cnBaseExt)
                MxCl_RegAFallido.Fecha_Server = FechaHoraReal()
                MxCl_RegAFallido.FechaHoraServer = FechaHoraServer
                MxCl_RegAFallido.agregar_RegFallidos(0, objConf.IDCliente, objConf.IDPunto, objPersonal.idSucursal, 0, FechaHoraReal(), Nothing)
                objConf.EscribirLog(DirLog, "Persona no reconodida", 1)
                Buscar_RefSuc = Nothing
                MxCl_RegAFallido = Nothing
                Retorna_MSG("J1")
            End If
        End If
        ' Reached only by paths that do not use Exit Function; the throttled and absence paths
        ' return before these references are cleared.
        objPersonal = Nothing
        objConf = Nothing
        objSincro = Nothing
        objNoAsign = Nothing
    End Function

#End Region

    Private Sub Fin_Marcacion()
    End Sub

#Region "Funciones Post-Marcacion"
    ''' <summary>
    ''' Maps a result code to the screen text; UCase makes the match case-insensitive, so "sc" gives
    ''' the lunch-out text. H2 and E share the same text, and any unlisted code returns an empty
    ''' string.
    ''' </summary>
    Private Function MSG(ByVal Op As String) As String
        Dim Aux As String = ""  'Variable auxiliar para almacenar los mensajes
        Select Case UCase(Op)

            Case "J1"
                Aux = "Huella no reconocida."
            Case "F1"
                Aux = "Dirigirse a Recursos Humanos."
            Case "D2"
                Aux = "La aplicacion no permite marcaciones con Turno sin Asignar"
            Case "H2"
                Aux = "Se ha Registrado su entrada al Turno"
            Case "E"
                Aux = "Se ha Registrado su entrada al Turno"
            Case "SC"
                Aux = "Se ha Registrado su Salida a Colacion"
            Case "EC"
                Aux = "Se ha Registrado su Entrada de Colacion"
            Case "S"
                Aux = "Se ha Registrado su Salida del Turno"
            Case "EE2"
                Aux = "Se ha Registrado correctamente su Turno"
        End Select
        Return Aux
    End Function

    ''' <summary>
    ''' Shorter labels for the same codes, for printed output; D2 has no entry here, so it returns
    ''' an empty string like any unlisted code.
    ''' </summary>
    Private Function MSG_Impresora(ByVal Op As String) As String
        Dim Aux As String = ""  'Variable auxiliar para almacenar los mensajes
        Select Case UCase(Op)

            Case "J1"
                Aux = "Huella no reconocida."
            Case "F1"
                Aux = "Dirigirse a Recursos Humanos."

            Case "H2"
                Aux = "Entrada al Turno"
            Case "E"
                Aux = "Entrada al Turno"
            Case "SC"
                Aux = "Salida a Colacion"
            Case "EC"
                Aux = "Entrada de Colacion"
            Case "S"
                Aux = "Salida del Turno"
            Case "EE2"
                Aux = "Su Turno"
        End Select
        Return Aux
    End Function

    ''' <summary>
    ''' Builds the wait text for the event code of the last mark, shows it on the message panel and
    ''' calls Fin_Marcacion. Lapso_Sensor is the remaining seconds passed in by control_Sensor, and
    ''' an unlisted code shows an empty label.
    ''' </summary>
    Private Function Msg_Intento(ByVal Op As String, ByVal Lapso_Sensor As Long)
        Dim Aux As String = ""  'Variable auxiliar para almacenar los mensajes
        Select Case UCase(Op)

            Case "E"
                Aux = "Usted ya tiene un registro de su Entrada al Turno," & vbCrLf & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."
            Case "SC"
                Aux = "Usted ya tiene un registro de su Salida a Colacion," & vbCrLf & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."
            Case "EC"
                Aux = "Usted ya tiene un registro de su Entrada a Colacion," & vbCrLf & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."
            Case "S"
                Aux = "Usted ya tiene un registro de su Salida del Turno," & vbCrLf & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."
            Case "EE2"
                Aux = "Usted ya tiene su Marcación de Presencia," & vbCrLf & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."
            Case "VAL"
                Aux = "Usted ya fue Identificado con Exito" & vbCrLf & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."

        End Select
        swicth_Paneles(Panel_Activo.Panel_Mensaje)
        Me.LblMensaje.Text = Aux
        Fin_Marcacion()
    End Function

#End Region

    ''' <summary>
    ''' Writes FechaServer into one column of the event record Id_RegEventos. The column is chosen
    ''' by the shared Marcacion_Automatica, read after marcacion_UmbralEntrada has been given the
    ''' record's first row, Umbral and the sensor lapse.
    ''' </summary>
    Function Generar_PostMarcacion(ByVal Id_Persona As Long, ByVal Id_RegEventos As Long, ByVal coneccionSQL As OleDbConnection, ByVal FechaServer As DateTime, ByVal Umbral As Long, Optional ByVal GradoSensibilidad As Long = 0)

        Dim MiDataTable As New DataTable
        Dim objEventos As MxCl_RegEventos = New MxCl_RegEventos(coneccionSQL)
        Dim LapsoSensor_Ent As Long
        Dim ultMarca As String = ""
        ' The default lapse is 180 and a positive GradoSensibilidad replaces it, for example 60
        ' gives 60; zero or a negative value keeps 180.
        LapsoSensor_Ent = 180
        Dim Id_Empresa As Long = 0

        If GradoSensibilidad > 0 Then
            LapsoSensor_Ent = GradoSensibilidad
        End If

        ' Nothing is written for a zero event id, a zero person id or a connection that is not
        ' open.
        If Id_RegEventos <> 0 And Not IsNothing(Id_RegEventos) And Id_Persona <> 0 Then
            If coneccionSQL.State = ConnectionState.Open Then

                ' The lookup must return at least one row, since Rows(0) supplies the company id
                ' and the row for the threshold check.
                MiDataTable = objEventos.traer_RegEventos(Id_RegEventos)
                Id_Empresa = MiDataTable.Rows(0).Item("MX06_IDEMPRESA")
                'Marcacion Automatica
                ultMarca = ultima_Marcacion(MiDataTable)
                ' Called before the Select Case, which reads Marcacion_Automatica right
                ' afterwards.
                marcacion_UmbralEntrada(FechaServer, Umbral, MiDataTable.Rows(0), LapsoSensor_Ent)
                Select Case Marcacion_Automatica
                    'Entrada al Turno

                    Case Horarios_Marcacion.Marcacion_Entrada

                        objEventos.Fecha_Server = FechasHoras
                        objEventos.FechaHoraServer = FechaHoraServer
                        ' The position of FechaServer in the optional argument list selects the
                        ' column: eighth for entry, ninth for lunch out, tenth for lunch in and
                        ' eleventh for exit, and each call also passes FechaServer in a later
                        ' slot.
                        objEventos.agregar_RegEventos(Id_RegEventos, , , , , , , FechaServer, , , , FechaServer)

                    Case Horarios_Marcacion.Marcacion_Salida_Colacion
                        'Si la marcacion a Colacion es validada

                        objEventos.Fecha_Server = FechasHoras
                        objEventos.FechaHoraServer = FechaHoraServer
                        objEventos.agregar_RegEventos(Id_RegEventos, , , , , , , , FechaServer, , , , FechaServer)

                    Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                        'Si la marcacion a Colacion es validada

                        objEventos.Fecha_Server = FechasHoras
                        objEventos.FechaHoraServer = FechaHoraServer

                        objEventos.agregar_RegEventos(Id_RegEventos, , , , , , , , , FechaServer, , , , FechaServer)

                    ' For the exit mark, the last argument is 1 when es_completo reports a
                    ' complete record and 0 otherwise. Turn costs are recalculated with
                    ' calculos_Registros only in the complete case.
                    Case Horarios_Marcacion.Marcacion_Salida

                        objEventos.Fecha_Server = FechasHoras
                        objEventos.FechaHoraServer = FechaHoraServer

                        'Actualizar el Registro de Eventos

                        If es_completo(Id_RegistroEvento, coneccionSQL) Then
                            'Actualiza la marca de Salida
                            objEventos.agregar_RegEventos(Id_RegEventos, , , , , , , , , , FechaServer, , , , FechaServer, , , , , , , , , 1)
                            'Actualiza costos turno

                            calculos_Registros(Id_RegEventos, Id_Empresa, Id_Persona, coneccionSQL)

                        Else
                            'Actualiza la marca de Salida
                            objEventos.agregar_RegEventos(Id_RegEventos, , , , , , , , , , FechaServer, , , , FechaServer, , , , , , , , , 0)
                        End If

                    Case Horarios_Marcacion.Marcacion_Nula

                End Select
                ' Resets the shared choice so the next call starts from Marcacion_Nula, whatever
                ' the threshold check sets then.
                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
            End If
        End If
        objEventos = Nothing
    End Function

#Region "Funcion que restrige el siguente termino del Sesor"

    ''' <summary>
    ''' Returns False, and shows the remaining wait, only when the same non-zero person marks again
    ''' within SegundosDist seconds of the previous mark. Example: previous mark at t, lapse 10,
    ''' current at t+4; t+10 &gt;= t+4, so it is blocked with 6 seconds left.
    ''' </summary>
    Private Function control_Sensor(ByVal Id_PersonaAct As Long, ByVal Id_PersonaAnt As Long, ByVal FechaHoraMarcaAct As DateTime, ByVal FechaHoraMarcaAnt As DateTime, ByVal SegundosDist As Long, ByVal EventoSensor As String) As Boolean
        control_Sensor = True
        Dim SegFaltante As Long = 0
        If Id_PersonaAct <> 0 Then
            If Id_PersonaAct = Id_PersonaAnt Then
                ' The comparison is inclusive, so a mark exactly SegundosDist seconds later is
                ' still blocked and reported with 0 seconds left.
                If FechaHoraMarcaAnt.AddSeconds(SegundosDist) >= FechaHoraMarcaAct Then
                    control_Sensor = False
                    'Mostrar los Tiempos
                    SegFaltante = DateDiff(DateInterval.Second, FechaHoraMarcaAct, FechaHoraMarcaAnt.AddSeconds(SegundosDist))
                    ' Keeps the value shown in the message from going below zero.
                    SegFaltante = IIf(SegFaltante < 0, 0, SegFaltante)
                    Msg_Intento(EventoSensor, SegFaltante)
                End If
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' On each tick, shows the updater icon while Bandera_IcoActualizador2 is set. Otherwise it
    ''' hides that icon, and also hides ni_Ok when Bandera_IcoActualizador is set.
    ''' </summary>
    Private Sub TmrVerificaBandera_Elapsed(ByVal sender As Object, _
                                            ByVal e As System.Timers.ElapsedEventArgs) Handles TmrVerificaBandera.Elapsed

        'Cambio de Icono Actualizador ----------------------------------------------------------------
        If Bandera_IcoActualizador2 = True Then
            If Me.Ico_Actualizacion.Visible = False Then
                Me.Ico_Actualizacion.Visible = True
            End If
        Else
            Me.Ico_Actualizacion.Visible = False
            If Me.ni_Ok.Visible = True And Bandera_IcoActualizador = True Then
                Me.ni_Ok.Visible = False
            End If
        End If
        ' -------------------------------------------------------------------------------------------

        Try
            ' Runs after the updater block, so its ni_Ok setting wins. ni_Ok hidden above is shown
            ' again in the same tick unless FlagSincronizando is set, and Ico_Sincro and ni_Ok end
            ' up in opposite states.
            If FlagSincronizando = True Then
                If Ico_Sincro.Visible = False Then
                    Ico_Sincro.Visible = True
                End If
                If Me.ni_Ok.Visible = True Then
                    Me.ni_Ok.Visible = False
                End If
            Else
                If Me.ni_Ok.Visible = False Then
                    Me.ni_Ok.Visible = True
                End If
                If Me.Ico_Sincro.Visible = True Then
                    Me.Ico_Sincro.Visible = False
                End If
            End If
        Catch ex As Exception
            MsgBox("Error 154")
        End Try


    End Sub
    ''' <summary>
    ''' Stops the timer and then closes it, which releases it, so no further Elapsed events are
    ''' raised and it cannot simply be started again.
    ''' </summary>
    Private Function ApagarTimerBandera()
        TmrVerificaBandera.Stop()
        TmrVerificaBandera.Close()
    End Function
    ''' <summary>
    ''' Refreshes the clock display on each tick; a failure is written to the log file and not
    ''' rethrown, so the timer keeps firing.
    ''' </summary>
    Private Sub TimerHora_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerHora.Elapsed
        Try
            Actualizahoradisplay()

        Catch ex As Exception
            Dim newConf As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
            newConf.EscribirLog(DirLog, "---------------------------------------------------", 1)
            newConf.EscribirLog(DirLog, "Existe un error en el TimerHoraElpased al ejecutarse Actualizahoradisplay()", 1)
            newConf.EscribirLog(DirLog, "al ejecutarse Actualizahoradisplay()", 1)
        End Try


    End Sub

End Class
