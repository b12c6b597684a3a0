' Records a time-clock mark for an employee whose latest event row is incomplete: either it has no
' shift assignment, or it has one but the mark is not yet far enough past the scheduled times.
' AlgIncompleto reads that row and the employee's parameters, measures the minutes since the last
' recorded or scheduled time, and hands off to AlgCompletos when enough time has passed. Otherwise
' it tries to attach a shift assignment to the row, then tests the mark against windows of P5
' minutes around the scheduled exit, lunch return, lunch out and entry times, in that order. A
' matching window either records one event, queues it, prints a ticket and ends the mark, or logs
' a failed event with message "DM". When there is no assignment, or no window matches, it shows
' the button panel so the user picks the mark type by hand. It shares form-level state with the
' methods it calls, such as FechasHoras, Id_RegistroEvento, VarEstado, objturno and the labels.
Imports System.Data.OleDb
Imports MxCf_Objetos
Imports MxSincronizacion.MxSi_Sincronizacion
Imports System.Net.WebRequestMethods
Imports MxStdBioSign

Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form

#Region " Algoritmo Incompleto "

    ''' <summary>
    ''' Works only on row 0 of objUltReg, so the caller must pass a table with at least one row. It
    ''' writes through the ByRef arguments: the shift columns of that row may be filled here, and
    ''' objRegistro is reset, then recreated only on the assigned-shift path.
    ''' </summary>
    Private Function AlgIncompleto(ByVal objEmpleado As MxCL_Personal, ByVal FechadeMarca As Date, ByRef cnbase As OleDbConnection, ByRef objUltReg As DataTable, ByRef objRegistro As MxCl_RegEventos, Optional ByVal TAOP As Integer = 0)
        ' *********************************************************************************************
        ' AlgIncompleto( MxCL_Personal, fecha de evento, Optional Tipo admin op (0)) as object
        ' Entrada: Recibe los objetos del empleado a evaluar y la fecha, y si es tipo admin op.
        ' Descripción: Esta función evalua las distintos posibilidades con un algoritmo incompleto, 
        '              es decir, tiene una marcación sin turno asignado, o tiene turno asignado pero 
        '              no tienen la diferencias de pasada e inicio requeridas por la función.
        ' *********************************************************************************************
        Dim oConfXML As New MxCL_ConfXML(FileConf)
        ' Never reassigned in this method, so each "If msg_turno = """ test below is true and the
        ' turn label is always set.
        Dim msg_turno As String = ""
        Dim Marcacion_Activa As String = ""
        ' True means enough minutes have passed since the reference time for the mark to go to
        ' AlgCompletos instead of being handled here.
        Dim TurnoAsignado As Boolean = False
        Dim MarcacionEfectuada As Boolean = False
        Dim encontroMarca As Boolean = False
        ' Declared as Object so that it can hold either a date read from the row or Nothing when
        ' the row has no usable value.
        Dim Registro_FueraDato As Object
        ' Declared as Object because it receives the result of Busca_Asiganacion_Turnos, which is
        ' then compared with 0.
        Dim IDAsigTurno As Object
        Dim bTurnoEncontrado As Boolean
        Dim objEve_Fallido As MxCl_EvnFallido
        Dim Parametros As MxCl_Parametro

        ' These are form-level fields, not locals. FechasHoras keeps the mark time that is later
        ' passed to Fecha_Server, Imprimir and agregar_RegFallidos.
        ProcesoActivo = "AI"
        FechasHoras = FechadeMarca
        Parametros = New MxCl_Parametro(cnbase)
        ' Loads the parameter set of this employee. Its P5 value is used below as a margin in
        ' minutes on each side of a scheduled time.
        Parametros.VeParametros(objEmpleado.IdPersonal)
        UmbralEventos = Parametros.P5
        ' Id_RegistroEvento is the key that every agregar_RegEventos, es_completo,
        ' calculos_Registros and Agregar_RegaCola call below uses. Reading it from row 0 fails if
        ' the table is empty.
        Id_RegistroEvento = objUltReg.Rows(0)("mx13_id")
        ' verifica si hay  turno asignado
        Id_AsigTurno = IIf(IsDBNull(objUltReg.Rows(0)("mx10_asigturno")), 0, objUltReg.Rows(0)("mx10_asigturno"))
        ' The caller receives Nothing here unless the assigned-shift path below creates a new
        ' MxCl_RegEventos.
        objRegistro = Nothing

        ' ******************************************************************
        ' Si no existe IDAsigTurno es porque no existe una marca en el día
        ' Se debe buscar una marcación (exacto mismo algoritmo incompleto)
        ' buscar hacia atrás, primero desde la ultima marcación buscar si 
        ' entrada o salida, luego la colación y despues si marca 1–3. Se 
        ' opta por la última marcación dentro del intervalo por el umbral.
        ' ******************************************************************
        If IsDBNull(objUltReg.Rows(0)("mx10_asigturno")) Then
            ' Returns the name of a mark column. An empty result means no mark is recorded, and
            ' the name is then used directly as the column index on the next line.
            Marcacion_Activa = ultima_Marcacion(objUltReg)
            If Marcacion_Activa.Trim <> "" Then
                ' verifica si hay  fecha de turno en MX13
                Registro_FueraDato = IIf(IsDBNull(objUltReg.Rows(0)(Marcacion_Activa)), Nothing, objUltReg.Rows(0)(Marcacion_Activa))
            Else
                ' With no previous mark there is no reference time, so the mark is treated as not
                ' past the cutoff.
                Registro_FueraDato = Nothing
            End If
            ' compara que el turno sea de la misma fecha 
            ' de lo contrario se despliega un mensaje y no se continua
            If Registro_FueraDato <> Nothing Then
                ' Without a shift the cutoff is 720 minutes after the last real mark. Example:
                ' last mark 08:00 and new mark 20:30 gives 750 > 720, so TurnoAsignado becomes
                ' True and AlgCompletos runs. A mark at 19:00 gives 660, which stays False. A
                ' reference later than the mark also gives False.
                TurnoAsignado = IIf(Registro_FueraDato <= FechadeMarca, IIf(DateDiff(DateInterval.Minute, Registro_FueraDato, FechadeMarca) > 720, True, False), False)
            Else
                ' No last mark time means no cutoff can be measured, so the case stays in this
                ' method.
                TurnoAsignado = False
            End If
            ' Level 1 log line with the reference time, the mark time and their difference in
            ' hours, useful for tracing which branch was taken.
            oConfXML.EscribirLog(DirLog, "AI Evaluacion de Reg. Sin Turno (Fecha de Turno/Fecha Marcacion/Diferencia ) :" & Convert.ToString(Registro_FueraDato) & " / " & FechadeMarca.ToString & "/" & CStr(DateDiff(DateInterval.Hour, Registro_FueraDato, FechadeMarca)), 1)
        Else '**********************************************************************************************************************************
            ' With a shift the reference is the scheduled exit time, not the last real mark.
            Registro_FueraDato = objUltReg.Rows(0)("mx13_fh4_turno")
            If Registro_FueraDato <> Nothing Then
                ' With a shift the cutoff is 360 minutes after the scheduled exit. Example: exit
                ' 18:00 and a mark at 00:30 the next day gives 390 > 360, so the mark goes to
                ' AlgCompletos. A mark at 23:00 gives 300, which stays here.
                TurnoAsignado = IIf(Registro_FueraDato <= FechadeMarca, IIf(DateDiff(DateInterval.Minute, Registro_FueraDato, FechadeMarca) > 360, True, False), False)
            End If
            ' compara que el turno sea de la misma fecha 
            ' de lo contrario se despliega un mensaje y no se continua
            oConfXML.EscribirLog(DirLog, "AI Evaluacion de Reg. Con Turno  (Fecha de Turno/Fecha Marcacion/Diferencia) :" & Registro_FueraDato.ToString & " / " & FechadeMarca.ToString & "/" & CStr(DateDiff(DateInterval.Hour, Registro_FueraDato, FechadeMarca)), 1)
        End If

        ' Reset before the search so that only a successful assignment lookup below can set it.
        bTurnoEncontrado = False
        If TurnoAsignado Then
            ' The previous working day is treated as over. AlgCompletos receives only the
            ' employee, the mark time and the connection, not the row.
            oConfXML.EscribirLog(DirLog, "AI entra a AC", 1)
            ' la última jornada esta cerrada, por lo que se puede marcar la entrada
            ' o la salida nueva, porque no han pasado los dias especificados.
            ' Si la marcación es incompleta y tiene turno asignado, no se realiza y se debe reemplazar por incompleto
            AlgCompletos(objEmpleado, FechadeMarca, cnbase)
        Else
            ' Only rows without an assignment try to get one. Rows that already have one go
            ' straight to the window checks.
            If IsDBNull(objUltReg.Rows(0)("mx10_asigturno")) Then
                'busca asignaciones y pregunta si TAOP es 0 proviene de un proceso diferente a admin op
                If TAOP = 0 Then
                    ' The lookup only runs when TAOP is 0. Any other TAOP value skips it and
                    ' leaves the row without an assignment.
                    IDAsigTurno = objAsigna.Busca_Asiganacion_Turnos(Me.IdPersona, FechadeMarca, objUltReg)
                    If IDAsigTurno > 0 Then
                        'Busca FechasHoras e ID asig y se asigna en data table
                        objAsigna.Cargar_AsignacionTurno_Encontrado(Me.IdPersona, IDAsigTurno, objUltReg)
                        bTurnoEncontrado = True
                    End If
                End If
                ' Both conditions are needed: the lookup must have returned a positive id and
                ' loaded an assignment whose mx10_ID is set.
                If bTurnoEncontrado And objAsigna.mx10_ID <> Nothing Then
                    ' Writes the assignment into the caller's DataTable row so that the check
                    ' below, and the caller, see the shift. The DBNull check below then takes the
                    ' assigned-shift path.
                    objUltReg.Rows(0)("Mx10_AsigTurno") = objAsigna.mx10_ID
                    objUltReg.Rows(0)("Mx13_FH1_Turno") = objAsigna.mx10_FH1
                    ' A missing lunch time becomes DBNull, so the IsDBNull test on mx13_fh2_turno
                    ' and mx13_fh3_turno later treats the shift as a two-mark shift.
                    objUltReg.Rows(0)("Mx13_FH2_Turno") = IIf(objAsigna.mx10_FH2 = Nothing, DBNull.Value, objAsigna.mx10_FH2)
                    objUltReg.Rows(0)("Mx13_FH3_Turno") = IIf(objAsigna.mx10_FH3 = Nothing, DBNull.Value, objAsigna.mx10_FH3)
                    objUltReg.Rows(0)("Mx13_FH4_Turno") = objAsigna.mx10_FH4
                End If

            End If
            ' Checked again after the lookup. The row is still DBNull only when no assignment was
            ' found or the lookup was skipped.
            If IsDBNull(objUltReg.Rows(0)("mx10_asigturno")) Then
                ' D3 marks the no-shift button screen. The assigned-shift fallback below uses E3.
                VarEstado = "D3"
                lblTurno.Text = "Usted no tiene Turno Asignado"
                lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                lblHora.Text = FechadeMarca.ToString
                ' The form is made visible because the user must now press a button.
                Me.Visible = True

                Dim ColMarcas As New Collection
                ' Switches to the button panel. Only the marks that can still follow the last
                ' recorded one are offered.
                swicth_Paneles(Panel_Activo.Panel_Botones)
                ' Example: if the last recorded column is MX13_FH2, the only choices are lunch
                ' return and exit. If nothing is recorded, all four marks are offered.
                Select Case UCase(ultima_Marcacion(objUltReg))
                    Case ""
                        ColMarcas.Add("E")
                        ColMarcas.Add("SC")
                        ColMarcas.Add("EC")
                        ColMarcas.Add("S")
                    Case "MX13_FH1"
                        ColMarcas.Add("SC")
                        ColMarcas.Add("EC")
                        ColMarcas.Add("S")
                    Case "MX13_FH2"
                        ColMarcas.Add("EC")
                        ColMarcas.Add("S")
                    Case "MX13_FH3"
                        ColMarcas.Add("S")
                    Case "MX13_FH4"
                        ' Once the exit is recorded there are no further marks to choose from, and
                        ' the single entry "NN" is passed to Botonera instead.
                        ColMarcas.Add("NN")
                End Select

                Botonera(ColMarcas)

                ColMarcas = Nothing

                ' The timer starts after the buttons are built, so the screen waits a limited time
                ' for a choice.
                IniciaTimerAccion()
            Else

                '---------- Proceso activo
                '-- Detecta si ya marco la entrada
                '-- Dependiendo de la fechafin y el umbral
                '---------- Vital
                '-- Verificar por turno asignado
                '-- actual pregunta si ya marco
                '-- Esta avanzado el proceso que no tiene turno.

                Dim oConfDisplay As New MxCL_ConfXML(FileConf)
                ' Set by every branch that recognizes a window, whether it succeeds or fails. If
                ' it stays False, the mark gets the button screen at the end.
                Dim Incompleto_marcado As Boolean = False
                ' A new instance is created for this mark and returned to the caller through the
                ' ByRef argument.
                objRegistro = New MxCl_RegEventos(cnbase)
                objEve_Fallido = New MxCl_EvnFallido(cnbase)

                ' Both lunch times are DBNull, so the shift has only an entry and an exit, and
                ' only those two windows are tested.
                If IsDBNull(objUltReg.Rows(0)("mx13_fh2_turno")) And IsDBNull(objUltReg.Rows(0)("mx13_fh3_turno")) Then
                    ' Assigning DBNull to a Date raises an exception, so this path needs
                    ' mx13_fh4_turno to hold a date.
                    Dim objfechah4 As Date = objUltReg.Rows(0)("mx13_fh4_turno")

                    ' The exit window is open-ended: it starts P5 minutes before the scheduled
                    ' exit and has no upper limit. Example: exit 18:00 with P5 = 30 accepts 17:30
                    ' or later. A mark at 17:20 falls to the entry check.
                    If objfechah4.AddMinutes(-Parametros.P5) <= FechadeMarca Then
                        swicth_Paneles(Panel_Activo.Panel_Mensaje)
                        If msg_turno = "" Then
                            lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                        End If
                        lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                        lblHora.Text = FechadeMarca.ToString
                        ' verifica si está dentro del umbral.
                        If IsDBNull(objUltReg.Rows(0)("mx13_fh4")) Then
                            objRegistro.Fecha_Server = FechasHoras
                            objRegistro.FechaHoraServer = FechaHoraServer
                            ' es_completo selects which form of agregar_RegEventos is called. Only
                            ' the branch where it is True recalculates the record with
                            ' calculos_Registros.
                            If es_completo(Id_RegistroEvento, cnbase) Then
                                ' The mark time goes in two argument positions, and this call
                                ' passes 1 where the other branch passes 0.
                                objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                Call MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objEmpleado.idEmpresa, objPersonal.IdPersonal, cnbase)
                                encontroMarca = True
                                oConfXML.EscribirLog(DirLog, "-", 1)
                                oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                oConfXML.EscribirLog(DirLog, "AI de Marcacion de Salida : " & FechadeMarca.ToString, 1)
                            Else
                                ' Same call shape as the branch above but with 0 in that flag
                                ' position, and calculos_Registros is not called afterwards.
                                objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 0, "", -1, "", oConfDisplay.IDPunto, Nothing, 0)

                                encontroMarca = True
                                oConfXML.EscribirLog(DirLog, "-", 1)
                                oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                oConfXML.EscribirLog(DirLog, "Algoritmo de Marcacion de Salida : " & FechadeMarca.ToString, 1)

                            End If

                            ' The message, the printed ticket and Fin_Marcacion follow the event
                            ' write on both es_completo branches.
                            Retorna_MSG("S")
                            Imprimir(MSG_Impresora("S"), CStr(FechasHoras))
                            Fin_Marcacion()
                        Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                            ' The failed event keeps the assignment id from the row and the mark
                            ' time stored in FechasHoras.
                            objEve_Fallido.Fecha_Server = FechasHoras
                            objEve_Fallido.FechaHoraServer = FechaHoraServer
                            objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                            Retorna_MSG("DM")
                        End If
                        ' Set even after a failure, so that a mark in the exit window never
                        ' reaches the manual button screen.
                        Incompleto_marcado = True
                    Else
                        ' The entry window is symmetric: from P5 minutes before to P5 minutes
                        ' after the scheduled entry. Example: entry 08:00 with P5 = 15 accepts
                        ' 07:45 to 08:15. Because And does not short-circuit, CDate runs twice and
                        ' needs mx13_fh1_turno to be a date.
                        If CDate(objUltReg.Rows(0)("mx13_fh1_turno")).AddMinutes(-Parametros.P5) <= FechadeMarca And CDate(objUltReg.Rows(0)("mx13_fh1_turno")).AddMinutes(Parametros.P5) >= FechadeMarca Then
                            swicth_Paneles(Panel_Activo.Panel_Mensaje)

                            If msg_turno = "" Then
                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                            End If
                            lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                            lblHora.Text = FechadeMarca.ToString
                            ' verifica si está dentro del umbral.
                            If IsDBNull(objUltReg.Rows(0)("mx13_fh1")) Then
                                objRegistro.Fecha_Server = FechasHoras
                                objRegistro.FechaHoraServer = FechaHoraServer
                                ' The mark time fills the entry position and a second position.
                                ' The argument before "" is -1 here, while the exit writes use 1
                                ' or 0.
                                objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)

                                ' encontroMarca makes the end of the method reset the activation
                                ' state of the display.
                                encontroMarca = True
                                Retorna_MSG("E")
                                Imprimir(MSG_Impresora("E"), CStr(FechasHoras))

                                Fin_Marcacion()

                                oConfXML.EscribirLog(DirLog, "-", 1)
                                oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                oConfXML.EscribirLog(DirLog, "AI Marcacion de Entrada : " & FechadeMarca.ToString, 1)
                            Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                                objEve_Fallido.Fecha_Server = FechasHoras
                                objEve_Fallido.FechaHoraServer = FechaHoraServer
                                objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                Retorna_MSG("DM")
                            End If

                            ' Only a mark inside the entry window sets this. A mark before the
                            ' window leaves it False, so the button screen is shown.
                            Incompleto_marcado = True
                        End If

                    End If
                Else
                    'SE VALIDA EL USO DE LAS FECHAS HORAS DE SALIDAS
                    Dim objFechaMarca4 As Date = objUltReg.Rows(0)("mx13_fh4_turno")
                    ' This path means at least one lunch time is set. The exit is tested first
                    ' with the same open-ended window as the two-mark shift.
                    If objFechaMarca4.AddMinutes(-Parametros.P5) <= FechadeMarca Then
                        swicth_Paneles(Panel_Activo.Panel_Mensaje)
                        If msg_turno = "" Then
                            lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                        End If
                        lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                        lblHora.Text = FechadeMarca.ToString
                        ' verifica si está dentro del umbral.
                        If IsDBNull(objUltReg.Rows(0)("mx13_fh4")) Then
                            ' If proceso_decisionSecuencia returns True, nothing is written or
                            ' reported here, but Incompleto_marcado is still set to True further
                            ' down.
                            If Not proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh4") Then
                                objRegistro.Fecha_Server = FechasHoras
                                objRegistro.FechaHoraServer = FechaHoraServer
                                ' Same split as the two-mark shift: calculos_Registros runs only
                                ' when es_completo returns True.
                                If es_completo(Id_RegistroEvento, cnbase) Then

                                    objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                    Call MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objEmpleado.idEmpresa, objPersonal.IdPersonal, cnbase)
                                    encontroMarca = True

                                    oConfXML.EscribirLog(DirLog, "-", 1)
                                    oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                    oConfXML.EscribirLog(DirLog, "AI de Marcacion de Salida : " & FechadeMarca.ToString, 1)
                                Else
                                    objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 0, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                    encontroMarca = True

                                    oConfXML.EscribirLog(DirLog, "-", 1)
                                    oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                    oConfXML.EscribirLog(DirLog, "AI Marcacion de Salida : " & FechadeMarca.ToString, 1)

                                End If
                                ' Unlike the two-mark shift, the event here is also queued with
                                ' Agregar_RegaCola before the message and the ticket.
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                Retorna_MSG("S")
                                Imprimir(MSG_Impresora("S"), CStr(FechasHoras))
                                Fin_Marcacion()
                            End If
                        Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                            ' When a real exit already exists, the mark is only a failure if
                            ' asegurar_Marcacion returns False. Otherwise nothing further is done
                            ' here.
                            If Not asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, MxFr_Display2.Horarios_Marcacion.Marcacion_Salida) Then
                                objEve_Fallido.Fecha_Server = FechasHoras
                                objEve_Fallido.FechaHoraServer = FechaHoraServer
                                objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                Retorna_MSG("DM")
                            End If
                        End If
                        Incompleto_marcado = True
                    Else
                        ' This test needs mx13_fh3_turno to be a date, because CDate fails on
                        ' DBNull. A row that has only mx13_fh2_turno would raise an exception
                        ' here.
                        If CDate(objUltReg.Rows(0)("mx13_fh3_turno")).AddMinutes(-Parametros.P5) <= FechadeMarca And CDate(objUltReg.Rows(0)("mx13_fh3_turno")).AddMinutes(Parametros.P5) >= FechadeMarca Then

                            ' Both lunch windows contain the mark only when the lunch out and
                            ' lunch return times lie within 2·P5 minutes of each other. Example:
                            ' 13:00 and 13:30 with P5 = 20 give 12:40–13:20 and 13:10–13:50, which
                            ' overlap from 13:10 to 13:20.
                            If CDate(objUltReg.Rows(0)("mx13_fh2_turno")).AddMinutes(-Parametros.P5) <= FechadeMarca And CDate(objUltReg.Rows(0)("mx13_fh2_turno")).AddMinutes(Parametros.P5) >= FechadeMarca Then

                                swicth_Paneles(Panel_Activo.Panel_Mensaje)
                                If msg_turno = "" Then
                                    lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                End If
                                lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                                lblHora.Text = FechadeMarca.ToString
                                ' In the overlap the empty lunch column is filled in order: lunch
                                ' out first, then lunch return. If both are filled,
                                ' asegurar_Marcacion decides whether the mark is a failure.
                                If IsDBNull(objUltReg.Rows(0)("mx13_fh2")) Then
                                    If Not proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh2") Then
                                        ' The mark is written only if esta_dentro_marcacion
                                        ' accepts it for this column with Lapso_EntreMarcaciones.
                                        ' Otherwise a failed event is logged.
                                        If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh2", FechadeMarca, Lapso_EntreMarcaciones) Then
                                            objRegistro.Fecha_Server = FechasHoras
                                            objRegistro.FechaHoraServer = FechaHoraServer
                                            ' The mark time goes in the lunch-out position (9th
                                            ' argument) and a second position, with the same -1
                                            ' flag as the entry write.
                                            objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                            Retorna_MSG("SC")
                                            Imprimir(MSG_Impresora("SC"), CStr(FechasHoras))
                                            Fin_Marcacion()

                                            encontroMarca = True
                                            oConfXML.EscribirLog(DirLog, "-", 1)
                                            oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                            oConfXML.EscribirLog(DirLog, "AI Marcacion de Salida Colacion : " & FechadeMarca.ToString, 1)
                                        Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                                            objEve_Fallido.Fecha_Server = FechasHoras
                                            objEve_Fallido.FechaHoraServer = FechaHoraServer
                                            objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                            Retorna_MSG("DM")
                                        End If
                                    End If
                                ElseIf IsDBNull(objUltReg.Rows(0)("mx13_fh3")) Then
                                    If Not proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh3") Then
                                        If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh3", FechadeMarca, Lapso_EntreMarcaciones) Then
                                            objRegistro.Fecha_Server = FechasHoras
                                            objRegistro.FechaHoraServer = FechaHoraServer
                                            ' The mark time goes in the lunch-return position, one
                                            ' position after the lunch-out write.
                                            objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                            Retorna_MSG("EC")
                                            Imprimir(MSG_Impresora("EC"), CStr(FechasHoras))
                                            Fin_Marcacion()

                                            encontroMarca = True
                                            oConfXML.EscribirLog(DirLog, "-", 1)
                                            oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                            oConfXML.EscribirLog(DirLog, "AI Marcacion de Entrada Colacion : " & FechadeMarca.ToString, 1)
                                        Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                                            objEve_Fallido.Fecha_Server = FechasHoras
                                            objEve_Fallido.FechaHoraServer = FechaHoraServer
                                            objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                            Retorna_MSG("DM")
                                        End If
                                    End If
                                Else
                                    ' Both lunch marks already exist, so asegurar_Marcacion is
                                    ' asked to check the mark as a lunch-out mark.
                                    If Not asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, MxFr_Display2.Horarios_Marcacion.Marcacion_Salida_Colacion) Then
                                        objEve_Fallido.Fecha_Server = FechasHoras
                                        objEve_Fallido.FechaHoraServer = FechaHoraServer
                                        objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                        Retorna_MSG("DM")
                                    End If
                                End If
                            ElseIf IsDBNull(objUltReg.Rows(0)("mx13_fh3")) Then

                                swicth_Paneles(Panel_Activo.Panel_Mensaje)

                                ' This branch sets the label directly, without the msg_turno test
                                ' used elsewhere.
                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                                lblHora.Text = FechadeMarca.ToString
                                ' debe marcar entrada colacion
                                If Not proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh3") Then
                                    ' esta_dentro_marcacion is called with the same column, mark
                                    ' and gap as the overlap case above, so both places apply the
                                    ' same acceptance rule.
                                    If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh3", FechadeMarca, Lapso_EntreMarcaciones) Then
                                        If Not proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh3") Then
                                            objRegistro.FechaHoraServer = FechaHoraServer
                                            objRegistro.Fecha_Server = FechasHoras
                                            objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                            Retorna_MSG("EC")
                                            Imprimir(MSG_Impresora("EC"), CStr(FechasHoras))
                                            Fin_Marcacion()

                                            encontroMarca = True
                                            oConfXML.EscribirLog(DirLog, "-", 1)
                                            oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                            oConfXML.EscribirLog(DirLog, "AI Marcacion de Entrada Colacion : " & FechadeMarca.ToString, 1)
                                        End If
                                    Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                                        ' On a failure this branch redraws the message panel and
                                        ' labels before it logs the failed event.
                                        swicth_Paneles(Panel_Activo.Panel_Mensaje)
                                        lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                        lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                                        lblHora.Text = FechadeMarca.ToString
                                        objEve_Fallido.Fecha_Server = FechasHoras
                                        objEve_Fallido.FechaHoraServer = FechaHoraServer
                                        objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                        Retorna_MSG("DM")
                                    End If
                                End If
                            Else
                                ' The lunch return is already stored, so asegurar_Marcacion checks
                                ' the mark as a lunch-return mark before any failure is logged.
                                If Not asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, MxFr_Display2.Horarios_Marcacion.Marcacion_Entrada_Colacion) Then
                                    swicth_Paneles(Panel_Activo.Panel_Mensaje)
                                    lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                    lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                                    lblHora.Text = FechadeMarca.ToString
                                    objEve_Fallido.Fecha_Server = FechasHoras
                                    objEve_Fallido.FechaHoraServer = FechaHoraServer
                                    objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                    Retorna_MSG("DM")
                                End If
                            End If
                            ' Any mark inside the lunch-return window counts as handled, even when
                            ' no event was written.
                            Incompleto_marcado = True
                        Else
                            ' Reached only when the mark is outside both the exit and the
                            ' lunch-return windows. Here the lunch-out window is tested on its
                            ' own, and it needs mx13_fh2_turno to be a date.
                            If CDate(objUltReg.Rows(0)("mx13_fh2_turno")).AddMinutes(-Parametros.P5) <= FechadeMarca And CDate(objUltReg.Rows(0)("mx13_fh2_turno")).AddMinutes(Parametros.P5) >= FechadeMarca Then

                                swicth_Paneles(Panel_Activo.Panel_Mensaje)

                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                                lblHora.Text = FechadeMarca.ToString
                                ' debe marcar SALIDA COLACION
                                If IsDBNull(objUltReg.Rows(0)("mx13_fh2")) Then
                                    If Not proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh2") Then
                                        If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh2", FechadeMarca, Lapso_EntreMarcaciones) Then
                                            objRegistro.Fecha_Server = FechasHoras
                                            objRegistro.FechaHoraServer = FechaHoraServer
                                            ' The write is identical to the lunch-out write in the
                                            ' overlap case, so both paths store the same columns.
                                            objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                            Retorna_MSG("SC")
                                            Imprimir(MSG_Impresora("SC"), CStr(FechasHoras))
                                            Fin_Marcacion()

                                            encontroMarca = True
                                            oConfXML.EscribirLog(DirLog, "-", 1)
                                            oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                            oConfXML.EscribirLog(DirLog, "AI Marcacion de Salida Colacion : " & FechadeMarca.ToString, 1)
                                        Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                                            objEve_Fallido.Fecha_Server = FechasHoras
                                            objEve_Fallido.FechaHoraServer = FechaHoraServer
                                            objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                            Retorna_MSG("DM")
                                        End If
                                    End If
                                Else
                                    ' Lunch out is already stored, so the decision goes to
                                    ' asegurar_Marcacion with the lunch-out kind.
                                    If Not asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, MxFr_Display2.Horarios_Marcacion.Marcacion_Salida_Colacion) Then
                                        objEve_Fallido.Fecha_Server = FechasHoras
                                        objEve_Fallido.FechaHoraServer = FechaHoraServer
                                        objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                        Retorna_MSG("DM")
                                    End If
                                End If
                                ' Handled whenever the mark is in the lunch-out window, whatever
                                ' the outcome.
                                Incompleto_marcado = True
                            Else
                                'SE VALIDA EL USO DE LAS FECHAS HORAS DE ENTRADAS
                                If CDate(objUltReg.Rows(0)("mx13_fh1_turno")).AddMinutes(-Parametros.P5) <= FechadeMarca And CDate(objUltReg.Rows(0)("mx13_fh1_turno")).AddMinutes(Parametros.P5) >= FechadeMarca Then
                                    swicth_Paneles(Panel_Activo.Panel_Mensaje)
                                    lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                    lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                                    lblHora.Text = FechadeMarca.ToString
                                    ' The entry is only written if no real entry is stored.
                                    ' Otherwise a failed event is logged.
                                    If IsDBNull(objUltReg.Rows(0)("mx13_fh1")) Then
                                        objRegistro.Fecha_Server = FechasHoras
                                        objRegistro.FechaHoraServer = FechaHoraServer
                                        objRegistro.agregar_RegEventos(Id_RegistroEvento, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, -1, "", -1, "", oConfDisplay.IDPunto, Nothing, 0, 0)
                                        objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                        Retorna_MSG("E")
                                        Imprimir(MSG_Impresora("E"), CStr(FechasHoras))
                                        Fin_Marcacion()

                                        encontroMarca = True
                                        oConfXML.EscribirLog(DirLog, "-", 1)
                                        oConfXML.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                        oConfXML.EscribirLog(DirLog, "AI Marcacion de Entrada : " & FechadeMarca.ToString, 1)
                                    Else 'No se ha podido actualizar  el evento por que esta completo o fuera de la base. MSG DM
                                        objEve_Fallido.Fecha_Server = FechasHoras
                                        objEve_Fallido.FechaHoraServer = FechaHoraServer
                                        objEve_Fallido.agregar_RegFallidos(Nothing, oConfDisplay.IDCliente, oConfDisplay.IDPunto, objEmpleado.idSucursal, objUltReg.Rows(0)("MX10_ASIGTURNO"), FechasHoras, Nothing, Nothing)
                                        Retorna_MSG("DM")
                                    End If
                                    ' Set inside the entry-window If, so a mark outside every
                                    ' window skips it.
                                    Incompleto_marcado = True
                                End If
                            End If
                        End If
                    End If
                End If

                ' Set only by branches that wrote an event. Failed or declined marks leave the
                ' activation state as it is.
                If encontroMarca Then
                    Control_Activacion = False
                    control_ActivacionDisplay(True)
                End If

                ' No window claimed the mark, so the user chooses by hand, with the same button
                ' set as the no-shift screen but for an assigned shift.
                If Not Incompleto_marcado Then
                    Dim ColMarcas As New Collection
                    Me.Visible = True
                    swicth_Paneles(Panel_Activo.Panel_Botones)
                    swicth_Paneles(Panel_Activo.Panel_Botones)
                    ' The offered marks come from the last recorded column, exactly as in the
                    ' no-shift case above.
                    Select Case UCase(ultima_Marcacion(objUltReg))
                        Case ""
                            ColMarcas.Add("E")
                            ColMarcas.Add("SC")
                            ColMarcas.Add("EC")
                            ColMarcas.Add("S")
                        Case "MX13_FH1"
                            ColMarcas.Add("SC")
                            ColMarcas.Add("EC")
                            ColMarcas.Add("S")
                        Case "MX13_FH2"
                            ColMarcas.Add("EC")
                            ColMarcas.Add("S")
                        Case "MX13_FH3"
                            ColMarcas.Add("S")
                        Case "MX13_FH4"
                            ColMarcas.Add("NN")
                    End Select

                    Botonera(ColMarcas)

                    ColMarcas = Nothing

                    ' For a two-mark shift the lunch buttons are disabled even if Botonera offered
                    ' them.
                    If IsDBNull(objUltReg.Rows(0)("mx13_fh2_turno")) And IsDBNull(objUltReg.Rows(0)("mx13_fh3_turno")) Then
                        BtnSalColacion.Enabled = False
                        BtnEntColacion.Enabled = False
                    End If
                    lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                    lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                    lblHora.Text = FechadeMarca.ToString
                    ' E3 tells the rest of the form that the button screen belongs to an assigned
                    ' shift. D3 is used when there is none.
                    VarEstado = "E3"
                    ' Called with the mark, the P5 margin and the row. The last argument is 0 on
                    ' this path.
                    marcacion_UmbralCercano(FechadeMarca, Parametros.P5, objUltReg.Rows(0), 0)
                    ' Starts the same wait timer as the no-shift screen.
                    IniciaTimerAccion()
                End If
                ' Drops the local references once the mark has been handled. objRegistro is kept
                ' because it goes back to the caller.
                objEve_Fallido = Nothing
            End If
            oConfXML = Nothing
        End If

    End Function
#End Region

End Class
