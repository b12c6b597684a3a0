' Handles one attendance attempt on the terminal form and the bookkeeping around it.
' Bloque_Inicial resolves the person id, loads the person and starts the activation timer. It then
' sends the attempt down one path: a failed-event record, a wait message from control_Sensor
' through Msg_Intento, a sync-and-algorithm run, or a verification-only record, each ending in a
' message code for Retorna_MSG. Generar_PostMarcacion writes an automatic mark into an existing
' event record according to the form field Marcacion_Automatica, and resets that field afterwards.
' MSG and MSG_Impresora turn codes into screen and printer text, and two timer handlers keep the
' status icons and the clock current.
Imports System.Security.Cryptography
'WS
Imports System.Web.Services
' PQ APP
Imports ADODB
Imports System.Data.OleDb


Partial Public Class MxFr_Display2

    Inherits System.Windows.Forms.Form

    'Este objeto se usa para controlar sensores..

    ' Almacena Horarios Marcación que se usa para Condicionar clientes que solo marquen un tipo de Entrada/Salida


    Public Function Bloque_Inicial(ByRef cnBaseExt As OleDbConnection, Optional ByVal FlagMarcacionClave As Boolean = False, Optional ByVal Id_PersonaClave As Long = Nothing)

        Dim dtRTMP As DataTable
        Dim objCnf As MxStdBioSign.MxCL_ConfXML

        Dim objEveFall As MxCl_EvnFallido
        Dim objEveNoAsig As MxCl_EvntNoAsign
        Dim objPersonalT As MxCL_Personal
        Dim objPunto As MxCl_Punto
        Dim objRegEventos As MxCl_RegEventos

        ' Built up front on the caller's connection, but used only when a sync server answers the
        ' probe further down.
        Dim objSinronizacion As New MxSincronizacion.MxCl_SinEventos(cnBaseExt)

        Dim CadenaHuella() As Byte 'Contiene la huella de la persona
        Dim dsHuella As DataSet ' contiene la cadena convertida
        Dim blnServidorDisponible As Boolean
        Dim objConf As MxStdBioSign.MxCL_ConfXML
        Dim ip_Servidor As MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
        Dim ServicioVerificador As String
        Dim sIP As String

        ' This same instance is later published through objPersonal, so the form and this method
        ' share one loaded person.
        objPersonalT = New MxCL_Personal(cnBaseExt)
        objCnf = New MxStdBioSign.MxCL_ConfXML(FileConf)

        ' With a key marking, the caller's id is taken as is; otherwise the id comes from
        ' Existe_Rut on the form's Rut_Persona. The default of Nothing for a Long is 0.
        If FlagMarcacionClave = True Then
            'No es necesario verificar en la base de datos para recuperar ID.
            IdPersona = Id_PersonaClave
        Else
            ' Existe la Persona?
            IdPersona = objPersonalT.Existe_Rut(Rut_Persona)
        End If

        ' Comparing a Long with Nothing compares it with 0, so an id of 0 means "not found" here
        ' and at every later Nothing test.
        If IdPersona <> Nothing Then
            Call objPersonalT.LeePersona(IdPersona)
            objPersonal = objPersonalT
        End If

        ' Runs before any validation, so the timer and FechaHoraActivado are set on every path,
        ' rejections included.
        timer_Activacion.Start()
        FechaHoraActivado = FechaHoraReal()

        '' validaciones
        If IdPersona = Nothing Then
            ' Each failure branch follows the same order: set Fecha_Server and FechaHoraServer,
            ' then call agregar_RegFallidos, then log and return a message code.
            objEveFall = New MxCl_EvnFallido(cnBaseExt)
            objPunto = New MxCl_Punto(cnBaseExt)
            objEveFall.Fecha_Server = FechaHoraReal()
            objEveFall.FechaHoraServer = FechaHoraServer
            objEveFall.agregar_RegFallidos(0, objCnf.IDCliente, objCnf.IDPunto, objPersonalT.idSucursal, 0,
                             FechaHoraReal(), Nothing, 0)
            objCnf.EscribirLog(DirLog, "Persona no Reconodida por BioSign", 1)
            objEveFall = Nothing
            objPunto = Nothing
            ' J1 is the code that MSG maps to the fingerprint-not-recognised text.
            Call Retorna_MSG("J1")
        Else
            ' control_Sensor compares this attempt with the previous one (Id_PersonaMarca,
            ' FechaMarcaUlt). False means the same person marked again inside Lapso_sensorMarca
            ' seconds, and the wait message has already been shown.
            If control_Sensor(IdPersona, Id_PersonaMarca, FechaHoraReal(), FechaMarcaUlt, Lapso_sensorMarca, Evento_MarcaUlt) = True Then
                If IdPersona <> Nothing Then
                    '' rescata los datos de la persona
                    objCnf.EscribirLog(DirLog, "Nombre Persona Reconocida: " & objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno, 1)

                    NombrePersona = objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno
                    AvisoPersona = objPersonalT.Aviso
                    ' An empty or Nothing FecAviso leaves FechaAvisoPersona holding whatever it
                    ' had before. Any other text goes through CDate, which throws if it is not a
                    ' date.
                    If objPersonalT.FecAviso = "" Or objPersonalT.FecAviso = Nothing Then
                    Else
                        FechaAvisoPersona = CDate(objPersonalT.FecAviso)

                    End If


                    ' Validity is checked before absence: an invalid person ends with F1 below and
                    ' is never tested for absence.
                    If objPersonalT.Persona_es_Valida(IdPersona, FechaHoraReal) Then
                        If objPersonalT.Persona_Ausente(IdPersona, FechaHoraReal) Then
                            objEveFall = New MxCl_EvnFallido(cnBaseExt)

                            objEveFall.Fecha_Server = FechaHoraReal()
                            objEveFall.FechaHoraServer = FechaHoraServer
                            objEveFall.agregar_RegFallidos(0, objCnf.IDCliente, objCnf.IDPunto, objPersonalT.idSucursal, 0,
                                             FechaHoraReal(), Nothing, 0)

                            lblPersona.Text = objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno

                            objCnf.EscribirLog(DirLog, "Ausencia Programada", 1)
                            ' JA reports a scheduled absence. No event is marked, only a
                            ' failed-event record.
                            Call Retorna_MSG("JA")
                            objEveFall = Nothing
                        Else

                            ' SoloVerifica = 0 runs the full marking path. Any other value only
                            ' stores a verification record and replies VAL.
                            If objCnf.SoloVerifica = 0 Then
                                ServicioVerificador = "/WebService/MxWs_ValidadoresFecha.asmx"

                                '' Verificando Servidores de Sincro
                                blnServidorDisponible = False
                                ' Each host in HttpColeccion is tried in order with a 1000 ms
                                ' timeout per request. The first one whose TraerFecha returns
                                ' without an exception stops the loop. For example, with three
                                ' hosts where the first times out and the second answers, the
                                ' third is never tried.
                                ip_Servidor = New MxWs_ValidadoresFecha.MxWs_ValidadoresFecha
                                ip_Servidor.Timeout = 1000

                                objConf = New MxStdBioSign.MxCL_ConfXML(FileConf)

                                For Each sIP In objConf.HttpColeccion

                                    Try
                                        ip_Servidor.Url = "http://" & sIP & ServicioVerificador
                                        ip_Servidor.TraerFecha()
                                        blnServidorDisponible = True
                                    Catch ex As Exception
                                        blnServidorDisponible = False
                                    End Try
                                    If blnServidorDisponible = True Then
                                        Exit For
                                    End If
                                Next
                                objConf = Nothing
                                ' The proxy is disposed once the loop ends, whichever host
                                ' answered or none.
                                ip_Servidor.Dispose()
                                ip_Servidor = Nothing

                                ' Sync runs only when some host answered. Otherwise only a log
                                ' line is written, and in both cases Ejecucion_Algoritmos still
                                ' runs afterwards.
                                If blnServidorDisponible = True Then
                                    ' CLng(NumPunto) throws if the form's point number is not
                                    ' numeric.
                                    objSinronizacion.Sincroniza_EventosServidor(objPersonalT.IdPersonal, objPersonalT.idSucursal, objPersonalT.IdCliente, CLng(NumPunto), PassCliente, FileConf)
                                Else
                                    objCnf.EscribirLog(DirLog, "ERROR SIN CONEXION A WEBSERVICE - Nombre Persona: " & objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno, 1)
                                End If

                                ' Ejecución de Algoritmo
                                Call Ejecucion_Algoritmos(objPersonalT, FechaHoraReal, cnBaseExt)
                            Else
                                ' ver solo verify que guarde en BD
                                objEveNoAsig = New MxCl_EvntNoAsign(cnBaseExt)
                                ' The insert and the success message share one Try, so a database
                                ' failure replies CL instead of VAL.
                                Try
                                    objEveNoAsig.agregar_Registro(0, objPersonalT.IdPersonal, objPersonalT.idEmpresa, objPersonalT.idSucursal, objCnf.IDCliente, FechaHoraReal, objCnf.IDPunto, "", 0)
                                    lblPersona.Text = objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno
                                    objCnf.EscribirLog(DirLog, "VALIDACION EXITOSA - Nombre Persona Validada Exitosamente: " & objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno, 1)
                                    Call Retorna_MSG("VAL")

                                Catch ex As Exception
                                    objCnf.EscribirLog(DirLog, "VALIDACION CON PROBLEMA EN BASE - Nombre Persona: " & objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno, 1)
                                    Call Retorna_MSG("CL")
                                End Try
                            End If
                        End If
                    Else
                        ' Reached when Persona_es_Valida is false; F1 maps to the "go to Human
                        ' Resources" text.
                        objEveFall = New MxCl_EvnFallido(cnBaseExt)
                        objEveFall.Fecha_Server = FechaHoraReal()
                        objEveFall.FechaHoraServer = FechaHoraServer
                        objEveFall.agregar_RegFallidos(0, objCnf.IDCliente, objCnf.IDPunto, objPersonalT.idSucursal, 0,
                                             FechaHoraReal(), Nothing, 0)

                        lblPersona.Text = objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno

                        objCnf.EscribirLog(DirLog, "Persona Bloqueada o Eliminada", 1)
                        Call Retorna_MSG("F1")
                        objEveFall = Nothing
                    End If

                Else
                    objEveFall = New MxCl_EvnFallido(cnBaseExt)
                    objPunto = New MxCl_Punto(cnBaseExt)
                    objEveFall.Fecha_Server = FechaHoraReal()
                    objEveFall.FechaHoraServer = FechaHoraServer
                    objEveFall.agregar_RegFallidos(0, objCnf.IDCliente, objCnf.IDPunto, objPersonalT.idSucursal, 0,
                                           FechaHoraReal(), Nothing, 0)
                    objCnf.EscribirLog(DirLog, "Persona no reconodida", 1)
                    objPunto = Nothing
                    objEveFall = Nothing
                    Call Retorna_MSG("J1")
                End If
            Else
                ' The wait message itself was already shown by control_Sensor through Msg_Intento;
                ' this branch only logs.
                objCnf.EscribirLog(DirLog, "Marca Bloqueada por haber marcado anteriormente dentro de 10 Seg.", 1)
                If IdPersona <> Nothing Then
                    objCnf.EscribirLog(DirLog, "Nombre Persona Reconocida: " & objPersonalT.Nombre & " " & objPersonalT.APaterno & " " & objPersonalT.AMaterno, 1)
                End If
                ' Leaving here skips the reference cleanup below.
                Exit Function
            End If
        End If

        ' Reached by every path except the repeat-marking exit above.
        objPersonalT = Nothing
        objCnf = Nothing
        objSinronizacion = Nothing
        objEveNoAsig = Nothing
        objPunto = Nothing
        objEveFall = Nothing

    End Function

    Private Sub Fin_Marcacion()

    End Sub


    ''' <summary>
    ''' UCase makes the code match case-insensitive. An unknown code returns an empty string. E and
    ''' H2 produce the same text.
    ''' </summary>
    Private Function MSG(ByVal Op As String) As String
        Dim msgRet As String = ""

        Select Case UCase(Op)

            Case "J1"

                msgRet = "Huella no reconocida."

            Case "F1"

                msgRet = "Dirigirse a Recursos Humanos."


            Case "D2"

                msgRet = "La aplicacion no permite marcaciones con Turno sin Asignar"

            Case "H2"

                msgRet = "Se ha Registrado su entrada al Turno"

            Case "E"

                msgRet = "Se ha Registrado su entrada al Turno"


            Case "SC"

                msgRet = "Se ha Registrado su Salida a Colacion"
            Case "EC"

                msgRet = "Se ha Registrado su Entrada de Colacion"


            Case "S"

                msgRet = "Se ha Registrado su Salida del Turno"


            Case "EE2"

                msgRet = "Se ha Registrado correctamente su Turno"


        End Select

        Return msgRet

    End Function

    '-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-

    Private Function MSG_Impresora(ByVal Op As String) As String
        ' Shorter printer texts for the same codes. There is no D2 case, so D2 prints an empty
        ' string here although MSG has text for it.
        Dim msgRet As String = ""

        Select Case UCase(Op)

            Case "J1"

                msgRet = "Huella no reconocida."

            Case "F1"

                msgRet = "Dirigirse a Recursos Humanos."


            Case "H2"

                msgRet = "Entrada al Turno"

            Case "E"

                msgRet = "Entrada al Turno"


            Case "SC"

                msgRet = "Salida a Colacion"
            Case "EC"

                msgRet = "Entrada de Colacion"


            Case "S"

                msgRet = "Salida del Turno"


            Case "EE2"

                msgRet = "Su Turno"


        End Select

        Return msgRet

    End Function

    ''-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*-*--*-*-

    Private Function Msg_Intento(ByVal Op As String, ByVal Lapso_Sensor As Long)
        ' Builds the retry text with the remaining seconds. For example, SC with 4 gives "Usted ya
        ' tiene un registro de su Salida a Colacion," then a new line and " espere 4 segundos para
        ' volver a intentar."
        Dim msgRet As String = ""

        Select Case UCase(Op)

            Case "E"

                msgRet = "Usted ya tiene un registro de su Entrada al Turno," & vbNewLine & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."

            Case "SC"

                msgRet = "Usted ya tiene un registro de su Salida a Colacion," & vbNewLine & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."

            Case "EC"

                msgRet = "Usted ya tiene un registro de su Entrada a Colacion," & vbNewLine & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."

            Case "S"

                msgRet = "Usted ya tiene un registro de su Salida del Turno," & vbNewLine & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."

            Case "EE2"

                msgRet = "Usted ya tiene su Marcación de Presencia," & vbNewLine & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."

            Case "VAL"

                msgRet = "Usted ya fue Identificado con Exito" & vbNewLine & " espere " & Lapso_Sensor.ToString & " segundos para volver a intentar."

        End Select


        ' The message panel is switched in for every code; an unknown code shows an empty label.
        Call swicth_Paneles(MxFr_Display2.Panel_Activo.Panel_Mensaje)
        LblMensaje.Text = msgRet

        Call Fin_Marcacion()

    End Function

    '' Bloque de Marcaciones Automaticas Consulta Umbral y Usa Consola
    'Como Persona Existe y Bio no encuentra copia de Marca para el dia consulta UMBRAL, si existe marcaciones previas en Base Generara
    'marcación para la persona..

#Region " Probando screen buffer consola "

    ''' <summary>
    ''' Fills one date pair of an existing event record without a new scan, using the timestamp
    ''' FechaServer. Only marcacion_UmbralEntrada's result in Marcacion_Automatica decides which
    ''' pair.
    ''' </summary>
    Public Function Generar_PostMarcacion(ByVal Id_Persona As Long, ByVal Id_RegEventos As Long, ByVal coneccionSQL As OleDbConnection,
                                      ByVal FechaServer As Date, ByVal Umbral As Long, Optional ByVal GradoSensibilidad As Long = 0)

        Dim dtRegEventos As New DataTable
        Dim tpMarca As String = ""
        Dim objRegEventos As New MxCl_RegEventos(coneccionSQL)
        Dim Id_Empresa As Long = 0
        Dim GradoSensibilidadPostMarca As Long
        ' The default sensitivity is 180. A caller's value replaces it only when it is positive,
        ' so 0 or a negative value keeps 180.
        GradoSensibilidadPostMarca = 180

        If GradoSensibilidad > 0 Then
            GradoSensibilidadPostMarca = GradoSensibilidad
        End If

        ' Nothing is written unless both the record id and the person id are non-zero.
        If Id_RegEventos <> 0 And Not IsNothing(Id_RegEventos) And Id_Persona <> 0 Then

            ' A connection that is not open makes the call a silent no-op.
            If coneccionSQL.State = ConnectionState.Open Then
                dtRegEventos = objRegEventos.traer_RegEventos(Id_RegEventos)
                ' Rows(0) requires traer_RegEventos to return at least one row; an empty table
                ' throws here.
                Id_Empresa = dtRegEventos.Rows(0)("MX06_IDEMPRESA")
                tpMarca = ultima_Marcacion(dtRegEventos)

                ' The Select below reads Marcacion_Automatica right after this call, and the
                ' method resets it to Marcacion_Nula at the end.
                Call marcacion_UmbralEntrada(FechaServer, Umbral, dtRegEventos.Rows(0), GradoSensibilidadPostMarca)

                ' Each case puts FechaServer into two argument positions of agregar_RegEventos:
                ' entry uses the 8th and 12th, lunch out the 9th and 13th, lunch in the 10th and
                ' 14th, and exit the 11th and 15th. The 24th argument is -1 in every case except
                ' exit.
                Select Case Marcacion_Automatica
                    Case Horarios_Marcacion.Marcacion_Entrada
                        '' Ingreso por comportamiento Automatico
                        objRegEventos.Fecha_Server = FechasHoras
                        objRegEventos.FechaHoraServer = FechaHoraServer
                        objRegEventos.agregar_RegEventos(Id_RegEventos, 0, 0, 0, 0, 0, 0, FechaServer, Nothing, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", 0, Nothing, 0, 0)

                    Case Horarios_Marcacion.Marcacion_Salida_Colacion
                        objRegEventos.Fecha_Server = FechasHoras
                        objRegEventos.FechaHoraServer = FechaHoraServer
                        objRegEventos.agregar_RegEventos(Id_RegEventos, 0, 0, 0, 0, 0, 0, Nothing, FechaServer, Nothing, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", 0, Nothing, 0, 0)

                    Case Horarios_Marcacion.Marcacion_Entrada_Colacion

                        objRegEventos.Fecha_Server = FechasHoras
                        objRegEventos.FechaHoraServer = FechaHoraServer
                        objRegEventos.agregar_RegEventos(Id_RegEventos, 0, 0, 0, 0, 0, 0, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", 0, Nothing, 0, 0)

                    Case Horarios_Marcacion.Marcacion_Salida

                        '' Ingreso por comportamiento Automatico
                        objRegEventos.Fecha_Server = FechasHoras
                        objRegEventos.FechaHoraServer = FechaHoraServer
                        ' On exit, the 24th argument is 1 and calculos_Registros runs on the
                        ' record when es_completo returns true. Otherwise it is 0 and no
                        ' calculation runs.
                        If es_completo(Id_RegistroEvento, coneccionSQL) Then
                            objRegEventos.agregar_RegEventos(Id_RegEventos, 0, 0, 0, 0, 0, 0, Nothing, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 1, "", -1, "", 0, Nothing, 0, 0)
                            ' proceso de cáculo
                            Call calculos_Registros(Id_RegEventos, Id_Empresa, Id_Persona, coneccionSQL)
                        Else
                            objRegEventos.agregar_RegEventos(Id_RegEventos, 0, 0, 0, 0, 0, 0, Nothing, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, FechaServer, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 0, "", -1, "", 0, Nothing, 0, 0)
                        End If

                    ' A null outcome writes nothing.
                    Case Horarios_Marcacion.Marcacion_Nula

                End Select

                ' The field lives on the form, so resetting it keeps the next call from reusing
                ' this outcome.
                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

            End If

        End If

        objRegEventos = Nothing

    End Function

    ''' <summary>
    ''' Returns False only when the current non-zero id equals the previous one and the previous
    ''' time plus SegundosDist is at or after now. For example, previous 10:00:00 and SegundosDist
    ''' 10 with the current time 10:00:04 is blocked with 6 seconds left. At exactly 10:00:10 it is
    ''' still blocked (&gt;=), with 0 left.
    ''' </summary>
    Private Function control_Sensor(ByVal Id_PersonaAct As Long, ByVal Id_PersonaAnt As Long,
                                    ByVal FechaHoraMarcaAct As Date, ByVal FechaHoraMarcaAnt As Date,
                                    ByVal SegundosDist As Long, ByVal EventoSensor As String) As Boolean
        Dim blMarcacion As Boolean = True
        Dim tmpsalida As Long = 0
        ' indica que no se puede marcar si Id_PersonaAct = Id_PersonaAnt y FechaHoraMarcaAnt + SegundosDist <> FechaHoraMarcaAct <>
        If Id_PersonaAct <> Nothing Then
            If Id_PersonaAct = Id_PersonaAnt Then
                If FechaHoraMarcaAnt.AddSeconds(SegundosDist) >= FechaHoraMarcaAct Then
                    blMarcacion = False
                    tmpsalida = DateDiff(DateInterval.Second, FechaHoraMarcaAct, FechaHoraMarcaAnt.AddSeconds(SegundosDist))
                    ' Keeps the displayed wait from ever going below zero.
                    tmpsalida = IIf(tmpsalida < 0, 0, tmpsalida)
                    Call Msg_Intento(EventoSensor, tmpsalida)
                End If
            End If
        End If

        Return blMarcacion
        '' Control de marcación para evitar falsas marcaciones por contar dedo 2 veces en sensor
    End Function

    ''' <summary>
    ''' Runs periodically: the update icon follows Bandera_IcoActualizador2, and the sync icon and
    ''' ni_Ok follow FlagSincronizando.
    ''' </summary>
    Private Sub TmrVerificaBandera_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TmrVerificaBandera.Elapsed

        If Bandera_IcoActualizador2 = True Then
            If Not (Ico_Actualizacion.Visible) Then Ico_Actualizacion.Visible = True
        Else
            Ico_Actualizacion.Visible = False
            ' The second block runs after this one, so when nothing is syncing ni_Ok is shown
            ' again in the same tick.
            If ni_Ok.Visible = True And Bandera_IcoActualizador = True Then ni_Ok.Visible = False
        End If

        Try


            If FlagSincronizando = True Then
                If Ico_Sincro.Visible = False Then Ico_Sincro.Visible = True
                If ni_Ok.Visible = True Then ni_Ok.Visible = False
            Else

                If ni_Ok.Visible = False Then ni_Ok.Visible = True
                If Ico_Sincro.Visible = True Then Ico_Sincro.Visible = False
            End If

        Catch ex As Exception
            ' Any failure while toggling the icons shows a message box instead of ending the
            ' handler.
            MsgBox("Error 154")
        End Try

    End Sub

    Private Function ApagarTimerBandera()

        ' Close disposes the System.Timers.Timer, so it cannot be started again after this call.
        TmrVerificaBandera.Stop()
        TmrVerificaBandera.Close()

    End Function

    Private Sub TimerHora_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerHora.Elapsed
        ' Errors from Actualizahoradisplay are only logged, so a failing tick does not stop later
        ' ticks.
        Try
            Call Actualizahoradisplay()
        Catch ex As Exception
            Dim ofile As New MxStdBioSign.MxCL_ConfXML(FileConf)
            Call ofile.EscribirLog(DirLog, "---------------------------------------------------", 1)
            Call ofile.EscribirLog(DirLog, "Existe un error en el TimerHoraElpased al ejecutarse Actualizahoradisplay()", 1)
            Call ofile.EscribirLog(DirLog, "al ejecutarse Actualizahoradisplay()", 1)
        End Try


    End Sub
#End Region
End Class
