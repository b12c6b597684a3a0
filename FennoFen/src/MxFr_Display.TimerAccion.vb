' Records attendance marks for the display form, either automatically when the one-shot timer
' TimerAccion elapses or manually from the entry and lunch-out buttons. Each handler opens its own
' OleDb connection and builds MxCl_RegEventos on it. It then passes the current time FechasHoras
' into one of four timestamp slots of agregar_RegEventos: entry, lunch out, lunch in or exit. Next
' it queues the event id with objSinUnico, shows a message and prints a ticket. Id_RegistroEvento
' is shared form state: an insert (first argument 0) sets it through Identity, and later marks
' pass it back so they update that same record. The branch taken depends on ProcesoActivo and
' VarEstado.
Imports MxStdBioSign
Imports System.Timers
Imports System.Data.OleDb

Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

#Region "  Declaraciones  "



#End Region

#Region " Windows Forms Designer generated code "

#End Region


#Region "      Timer "

    ''' <summary>
    ''' Runs once per IniciaTimerAccion call because AutoReset is False there. Under ProcesoActivo
    ''' "AC", state J2 inserts a new event with the entry slot filled and E2 logs a failed event.
    ''' Under "AI", D3 logs a failed event and E3 fills the slot chosen by Marcacion_Automatica.
    ''' After the Select the timer is disabled, the connection is closed and VarEstado is cleared.
    ''' </summary>
    Private Sub TimerAccion_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerAccion.Elapsed

        ' Used only to write the log lines to DirLog. It is released at the end of the handler.
        Dim ObjConf As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Dim Flag_Marca As Boolean = False

        ' The event and failed-event objects share this connection, and Identity reads the new row
        ' id over it. It must therefore stay open until the Select finishes; it is closed after
        ' ApagaTimerAccion.
        Dim Conn As New OleDbConnection
        Conn.ConnectionString = strCon
        Conn.Open()
        Dim Obj_RegEvento As MxCl_RegEventos = New MxCl_RegEventos(Conn)

        ' Switches to the message panel before any database work, so that Retorna_MSG output is
        ' what the user sees.
        swicth_Paneles(Panel_Activo.Panel_Mensaje)

        ' Each assigned schedule time stays Nothing when it equals Nothing (the default of its
        ' type); otherwise CDate converts it. The variable is declared As Object so that Nothing
        ' reaches agregar_RegEventos unchanged; a Date variable would instead hold Date.MinValue.
        Dim mx10_FH1 As Object
        If objAsigna.mx10_FH1 = Nothing Then
            mx10_FH1 = Nothing
        Else
            mx10_FH1 = CDate(objAsigna.mx10_FH1)
        End If
        Dim mx10_FH2 As Object
        If objAsigna.mx10_FH2 = Nothing Then
            mx10_FH2 = Nothing
        Else
            mx10_FH2 = CDate(objAsigna.mx10_FH2)
        End If
        Dim mx10_FH3 As Object
        If objAsigna.mx10_FH3 = Nothing Then
            mx10_FH3 = Nothing
        Else
            mx10_FH3 = CDate(objAsigna.mx10_FH3)
        End If
        Dim mx10_FH4 As Object
        If objAsigna.mx10_FH4 = Nothing Then
            mx10_FH4 = Nothing
        Else
            mx10_FH4 = CDate(objAsigna.mx10_FH4)
        End If

        ' "AC" calls agregar_RegEventos with 0 as the record id, producing a new row. "AI" passes
        ' Id_RegistroEvento so the existing row receives the new timestamp.
        Select Case ProcesoActivo

            Case "AC" ' Inicio

                Try

                    Select Case VarEstado

                        Case "J2" ' Revision de Autentificacion por Huella

                            ' Both server-time properties are set on the object before every
                            ' agregar call in this file.
                            Obj_RegEvento.Fecha_Server = FechasHoras
                            Obj_RegEvento.FechaHoraServer = FechaHoraServer

                            ' Argument layout: record id 0, client, MX04_ID, branch, company,
                            ' mx10_ID, person. Then come two groups of four timestamps in the
                            ' order entry, lunch out, lunch in, exit; here FechasHoras goes in
                            ' slot 1 of each group. After those come the four schedule times, the
                            ' counters, the flag -1 and the point id from configuration.
                            Obj_RegEvento.agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id,
                                                             FechasHoras,
                                                             Nothing, Nothing, Nothing,
                                                             FechasHoras,
                                                             Nothing, Nothing, Nothing,
                                                             mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                             0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)
                            ' Identity returns the id of the row just inserted on Conn, with no
                            ' transaction. Storing it lets later AI marks update this row instead
                            ' of inserting another.
                            Id_RegistroEvento = Identity(Conn, Nothing)
                            ' The id is queued only after the row exists.
                            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                            ' Message code "E" and the printed ticket both carry the same
                            ' FechasHoras value.
                            Retorna_MSG("E")
                            Imprimir(MSG_Impresora("E"), CStr(FechasHoras))

                            ' Setting Flag_Marca makes the end of the handler clear
                            ' Control_Activacion and re-enable the display.
                            Flag_Marca = True

                            Id_PersonaMarca = IdPersona

                            ' A "-" line separates entries in the log, followed by the person id
                            ' and the mark time.
                            ObjConf.EscribirLog(DirLog, "-", 1)
                            ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                            ObjConf.EscribirLog(DirLog, "Marcacion Automatica de Entrada : " & FechasHoras.ToString, 1)

                            Id_PersonaMarca = IdPersona


                        ' The failed event uses the client and point ids from configuration and
                        ' the current Id_AsigTurno. Flag_Marca stays False, so the display is not
                        ' re-armed here; Reinicio_Form clears the labels and shows message "RT".
                        Case "E2"  'RegFallido Timer

                            Dim Obj_EvnFallido As New MxCl_EvnFallido(Conn)

                            Obj_EvnFallido.Fecha_Server = FechasHoras
                            Obj_EvnFallido.FechaHoraServer = FechaHoraServer
                            Obj_EvnFallido.agregar_RegFallidos(0, ObjConfXML.IDCliente, ObjConfXML.IDPunto, objPersonal.idSucursal, Id_AsigTurno, FechasHoras, Nothing, 0)
                            Obj_EvnFallido = Nothing

                            Call Reinicio_Form()

                    End Select

                Catch ex As Exception

                    ' Any exception inside the AC branch only shows message "CL". Execution then
                    ' continues after the Select, so the timer is still disabled and the
                    ' connection closed.
                    Call Retorna_MSG("CL")

                End Try

            ' The AI branch has no Try of its own.
            Case "AI" ' Inicio Marcacion

                Select Case VarEstado

                    ' D3 writes a failed event with the same arguments as E2, shows "DM" and
                    ' leaves Flag_Marca False.
                    Case "D3"  'No Corresponde

                        Dim Obj_EvnFallido As New MxCl_EvnFallido(Conn)

                        Obj_EvnFallido.Fecha_Server = FechasHoras
                        Obj_EvnFallido.FechaHoraServer = FechaHoraServer
                        Obj_EvnFallido.agregar_RegFallidos(0, ObjConfXML.IDCliente, ObjConfXML.IDPunto, objPersonal.idSucursal, Id_AsigTurno, FechasHoras, Nothing, 0)
                        Retorna_MSG("DM")
                        Obj_EvnFallido = Nothing

                    ' Marcacion_Automatica selects which of the four timestamp slots receives
                    ' FechasHoras; each Case also shows the shift, the person's full name and the
                    ' time.
                    Case "E3"  'Marca Ak


                        Select Case Marcacion_Automatica

                            Case Horarios_Marcacion.Marcacion_Entrada 'Marc: Ent

                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = FechasHoras

                                Obj_RegEvento.Fecha_Server = FechasHoras
                                Obj_RegEvento.FechaHoraServer = FechaHoraServer
                                ' This is an update of Id_RegistroEvento, so the client, branch,
                                ' company and person arguments are 0 and only MX04_ID and mx10_ID
                                ' are sent. FechasHoras fills slot 1 (entry) in both groups.
                                Obj_RegEvento.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0,
                                    FechasHoras,
                                    Nothing, Nothing, Nothing,
                                    FechasHoras,
                                    Nothing, Nothing, Nothing,
                                    mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                    0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)


                                Id_PersonaMarca = IdPersona

                                ' Cleared here as well as at the end of the handler, where
                                ' Flag_Marca clears it again.
                                Control_Activacion = False

                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                                Call Retorna_MSG("E")
                                Call Imprimir(MSG_Impresora("E"), FechasHoras)

                                Flag_Marca = True

                                Id_PersonaMarca = IdPersona

                                ObjConf.EscribirLog(DirLog, "-", 1)
                                ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                                ObjConf.EscribirLog(DirLog, "Marcacion Automatica de Entrada : " & FechasHoras.ToString, 1)

                            Case Horarios_Marcacion.Marcacion_Salida_Colacion  ' Marc: Salida Colacionn

                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = FechasHoras

                                Obj_RegEvento.Fecha_Server = FechasHoras
                                Obj_RegEvento.FechaHoraServer = FechaHoraServer
                                ' Same update, with FechasHoras in slot 2 (lunch out) of both
                                ' groups: Nothing, FechasHoras, Nothing, Nothing.
                                Obj_RegEvento.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0,
                                                                 Nothing, FechasHoras, Nothing, Nothing,
                                                                 Nothing, FechasHoras, Nothing, Nothing,
                                                                 mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                                 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)

                                Id_PersonaMarca = IdPersona
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                                Call Retorna_MSG("SC")
                                Call Imprimir(MSG_Impresora("SC"), FechasHoras)

                                Flag_Marca = True

                                Id_PersonaMarca = IdPersona

                                ObjConf.EscribirLog(DirLog, "-", 1)
                                ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                                ObjConf.EscribirLog(DirLog, "Marcacion Automatica de Salida Colacion : " & FechasHoras.ToString, 1)

                            Case Horarios_Marcacion.Marcacion_Entrada_Colacion  ' Marc: Entrada Colacion

                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = FechasHoras

                                Obj_RegEvento.Fecha_Server = FechasHoras
                                Obj_RegEvento.FechaHoraServer = FechaHoraServer
                                ' Same update, with FechasHoras in slot 3 (lunch in) of both
                                ' groups.
                                Obj_RegEvento.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0,
                                                                             Nothing, Nothing, FechasHoras, Nothing,
                                                                             Nothing, Nothing, FechasHoras, Nothing,
                                                                             mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                                             0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)

                                Id_PersonaMarca = IdPersona
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                                Call Retorna_MSG("EC")
                                Call Imprimir(MSG_Impresora("EC"), FechasHoras)

                                Flag_Marca = True

                                Id_PersonaMarca = IdPersona

                                ObjConf.EscribirLog(DirLog, "-", 1)
                                ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                                ObjConf.EscribirLog(DirLog, "Marcacion Automatica de Entrada Colacion : " & FechasHoras.ToString, 1)

                            Case Horarios_Marcacion.Marcacion_Salida    ' Marc: Salida

                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = FechasHoras

                                Obj_RegEvento.Fecha_Server = FechasHoras
                                Obj_RegEvento.FechaHoraServer = FechaHoraServer
                                ' es_completo checks the stored record on this connection, and the
                                ' result sets the flag that is -1 in the other calls. When it is
                                ' True the flag is 1 and calculos_Registros runs for the record,
                                ' company and person; otherwise the flag is 0 and no calculation
                                ' runs. In both cases FechasHoras fills slot 4 (exit).
                                If es_completo(Id_RegistroEvento, Conn) Then
                                    Obj_RegEvento.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0,
                                                                                     Nothing, Nothing, Nothing, FechasHoras,
                                                                                     Nothing, Nothing, Nothing, FechasHoras,
                                                                                     mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                                                     0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto)
                                    ' Runs on the same open connection, after the exit timestamp
                                    ' has been written.
                                    MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, Conn)
                                Else
                                    Obj_RegEvento.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0,
                                                                                     Nothing, Nothing, Nothing, FechasHoras,
                                                                                     Nothing, Nothing, Nothing, FechasHoras,
                                                                                     mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                                                     0, 0, 0, 0, 0, "", -1, "", ObjConfXML.IDPunto)

                                End If

                                ' The id is queued after the update and, when the record was
                                ' complete, after the calculations.
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                                Call Retorna_MSG("S")
                                Call Imprimir(MSG_Impresora("S"), FechasHoras)

                                Flag_Marca = True

                                Id_PersonaMarca = IdPersona

                                ObjConf.EscribirLog(DirLog, "-", 1)
                                ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                                ObjConf.EscribirLog(DirLog, "Marcacion Automatica de Salida : " & FechasHoras.ToString, 1)

                            ' A mark outside every scheduled window. Both time values come from
                            ' FechaHoraReal, called twice rather than from FechasHoras.
                            ' Control_Activacion is cleared, but Flag_Marca stays False.
                            Case Horarios_Marcacion.Marcacion_Nula

                                ' Crear Reg Fallido, Marcacion fuera Horario Estipulado
                                Dim Obj_EvnFallido As New MxCl_EvnFallido(Conn)

                                Obj_EvnFallido.Fecha_Server = FechaHoraReal()
                                Obj_EvnFallido.FechaHoraServer = FechaHoraServer
                                Obj_EvnFallido.agregar_RegFallidos(0, ObjConfXML.IDCliente, ObjConfXML.IDPunto, objPersonal.idSucursal, Id_AsigTurno, FechaHoraReal, Nothing, 0)
                                Control_Activacion = False
                                Retorna_MSG("DM")
                                Obj_EvnFallido = Nothing

                        End Select


                End Select

        End Select

        ' This point is reached only if no exception escaped the AI branch. The timer is turned
        ' off before the connection is closed.
        Obj_RegEvento = Nothing

        Call ApagaTimerAccion()

        Conn.Close()

        ' When the mark was made in key (RUT) mode, that mode is switched off.
        If FlagMarcaRut = True Then

            Call Deshabilita_ModoClave()

        End If

        ' The display is re-enabled only when a mark was recorded; failed-event paths leave it as
        ' is.
        If Flag_Marca = True Then

            Control_Activacion = False
            Call control_ActivacionDisplay(True)

        End If

        ' Clearing VarEstado means a later elapse with no new state matches no Case and records
        ' nothing.
        VarEstado = ""

        ObjConf = Nothing

    End Sub

    ''' <summary>
    ''' Clears the person and shift labels and shows message "RT" on the message panel.
    ''' </summary>
    Private Sub Reinicio_Form()

        lblPersona.Text = ""
        lblTurno.Text = ""

        swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Call Retorna_MSG("RT")

    End Sub

    ''' <summary>
    ''' With AutoReset False the timer fires once per Start. Stopping it first when it is already
    ''' running makes the full interval count again from this call.
    ''' </summary>
    Private Sub IniciaTimerAccion()

        TimerAccion.AutoReset = False

        If TimerAccion.Enabled Then
            TimerAccion.Stop()
        End If

        TimerAccion.Start()


    End Sub

    ''' <summary>
    ''' Equivalent to Stop. The buttons call it first so that a pending automatic mark cannot fire
    ''' after a manual one.
    ''' </summary>
    Private Sub ApagaTimerAccion()

        TimerAccion.Enabled = False

    End Sub

#End Region


    ''' <summary>
    ''' Manual entry mark. Under "AC" it inserts a new record and takes its id from Identity; under
    ''' "AI" it updates Id_RegistroEvento. Whatever the outcome, it then finishes the mark, leaves
    ''' key mode if active and re-enables the display.
    ''' </summary>
    Private Sub btnEntrada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEntrada.Click

        Dim Conn As New OleDbConnection
        Conn.ConnectionString = strCon
        Conn.Open()
        Dim Obj_RegEvento As MxCl_RegEventos = New MxCl_RegEventos(Conn)

        Dim ObjConf As New MxStdBioSign.MxCL_ConfXML(FileConf)

        ' Disabling the timer here keeps its handler from recording a second mark for the same
        ' person.
        ApagaTimerAccion()

        swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Try

            ' Passed to Identity after an insert; it is never assigned in this method.
            Dim ObjTr As OleDbTransaction

            Obj_RegEvento.Fecha_Server = FechasHoras
            Obj_RegEvento.FechaHoraServer = FechaHoraServer

            Select Case ProcesoActivo

                Case "AC"

                    Dim mx10_FH1 As Object
                    If objAsigna.mx10_FH1 = Nothing Then
                        mx10_FH1 = Nothing
                    Else
                        mx10_FH1 = CDate(objAsigna.mx10_FH1)
                    End If
                    Dim mx10_FH2 As Object
                    If objAsigna.mx10_FH2 = Nothing Then
                        mx10_FH2 = Nothing
                    Else
                        mx10_FH2 = CDate(objAsigna.mx10_FH2)
                    End If
                    Dim mx10_FH3 As Object
                    If objAsigna.mx10_FH3 = Nothing Then
                        mx10_FH3 = Nothing
                    Else
                        mx10_FH3 = CDate(objAsigna.mx10_FH3)
                    End If
                    Dim mx10_FH4 As Object
                    If objAsigna.mx10_FH4 = Nothing Then
                        mx10_FH4 = Nothing
                    Else
                        mx10_FH4 = CDate(objAsigna.mx10_FH4)
                    End If

                    ' When objAsigna has no client id, the IDCLIENTE value from the configuration
                    ' file is used; when it has no person id, objPersonal.IdPersonal is used. IIf
                    ' evaluates both arguments, so the XML value is read and converted on every
                    ' call.
                    Obj_RegEvento.agregar_RegEventos(0, CDbl(IIf(objAsigna.MX00_IDCLIENTE = Nothing, CDbl(ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE")), objAsigna.MX00_IDCLIENTE)), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, CDbl(IIf(objAsigna.MX01_Id = Nothing, objPersonal.IdPersonal, objAsigna.MX01_Id)),
                                                FechasHoras,
                                                Nothing, Nothing, Nothing,
                                                FechasHoras,
                                                Nothing, Nothing, Nothing,
                                                mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)

                    Id_PersonaMarca = IdPersona

                    ObjConf.EscribirLog(DirLog, "-", 1)
                    ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConf.EscribirLog(DirLog, "Marcacion de Entrada : " & FechasHoras.ToString, 1)

                Case "AI"

                    ' The AI update sends 0 for every id, Nothing for the schedule times, and no
                    ' point-id argument. FechasHoras goes in slot 1 of both groups.
                    Obj_RegEvento.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0, 0, 0,
                                                FechasHoras,
                                                Nothing, Nothing, Nothing,
                                                FechasHoras,
                                                Nothing, Nothing, Nothing,
                                                Nothing, Nothing, Nothing, Nothing,
                                                0, 0, 0, 0, -1, "", -1, "")

                    Id_PersonaMarca = IdPersona

                    ObjConf.EscribirLog(DirLog, "-", 1)
                    ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConf.EscribirLog(DirLog, "Marcacion de Entrada : " & FechasHoras.ToString, 1)

            End Select


            ' After an insert (AC) Id_RegistroEvento is taken from Identity on the still-open
            ' connection; the lunch and exit marks later pass this id, so they update the same record.
            If ProcesoActivo = "AC" Then Id_RegistroEvento = Identity(Conn, ObjTr)
            ' For AC the id just read from Identity is queued; for AI it is the id already held.
            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
            Obj_RegEvento = Nothing
            Conn.Close()


            Call Retorna_MSG("E")
            Call Imprimir(MSG_Impresora("E"), FechasHoras)


        Catch ex As Exception

            ' On failure the connection is closed here, because the Close inside the Try may not
            ' have been reached. Message "CL" is then shown.
            Conn.Close()

            Call Retorna_MSG("CL")

        End Try

        ' Runs after success or failure, followed by leaving key mode, recording the person,
        ' clearing Control_Activacion and re-enabling the display.
        Call Fin_Marcacion()

        If FlagMarcaRut = True Then

            Call Deshabilita_ModoClave()

        End If

        ObjConf = Nothing

        Id_PersonaMarca = IdPersona

        Control_Activacion = False

        Call control_ActivacionDisplay(True)

    End Sub

    ''' <summary>
    ''' Manual lunch-out mark, with the same flow as the entry button but writing FechasHoras into
    ''' slot 2 and showing code "SC".
    ''' </summary>
    Private Sub BtnSalColacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalColacion.Click

        Dim ObjConf As New MxStdBioSign.MxCL_ConfXML(FileConf)

        Dim Conn As New OleDbConnection
        Conn.ConnectionString = strCon
        Conn.Open()
        Dim Obj_RegEvento As MxCl_RegEventos = New MxCl_RegEventos(Conn)

        ApagaTimerAccion()

        swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Try

            Obj_RegEvento.Fecha_Server = FechasHoras
            Obj_RegEvento.FechaHoraServer = FechaHoraServer

            ' The schedule times are computed before the branch because both AC and AI pass them.
            Dim mx10_FH1 As Object
            If objAsigna.mx10_FH1 = Nothing Then
                mx10_FH1 = Nothing
            Else
                mx10_FH1 = CDate(objAsigna.mx10_FH1)
            End If
            Dim mx10_FH2 As Object
            If objAsigna.mx10_FH2 = Nothing Then
                mx10_FH2 = Nothing
            Else
                mx10_FH2 = CDate(objAsigna.mx10_FH2)
            End If
            Dim mx10_FH3 As Object
            If objAsigna.mx10_FH3 = Nothing Then
                mx10_FH3 = Nothing
            Else
                mx10_FH3 = CDate(objAsigna.mx10_FH3)
            End If
            Dim mx10_FH4 As Object
            If objAsigna.mx10_FH4 = Nothing Then
                mx10_FH4 = Nothing
            Else
                mx10_FH4 = CDate(objAsigna.mx10_FH4)
            End If


            Select Case ProcesoActivo

                Case "AC"

                    ' An insert with the same client and person fallbacks as the entry button.
                    ' Counting positionally, FechasHoras lands in slot 2 of each timestamp group.
                    Obj_RegEvento.agregar_RegEventos(0, CDbl(IIf(objAsigna.MX00_IDCLIENTE = Nothing, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE)), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, CDbl(IIf(objAsigna.MX01_Id = Nothing, objPersonal.IdPersonal, objAsigna.MX01_Id)),
                                                   Nothing, FechasHoras,
                                                   Nothing, Nothing, Nothing,
                                                   FechasHoras,
                                                   Nothing, Nothing,
                                                   mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                   0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)

                    Id_PersonaMarca = IdPersona

                    ObjConf.EscribirLog(DirLog, "-", 1)
                    ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConf.EscribirLog(DirLog, "Marcacion de Salida Colacion : " & FechasHoras.ToString, 1)

                Case "AI"

                    ' Updates Id_RegistroEvento with slot 2 filled and no point-id argument, like
                    ' the AI entry update.
                    Obj_RegEvento.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0,
                                                               Nothing, FechasHoras, Nothing, Nothing,
                                                               Nothing, FechasHoras, Nothing, Nothing,
                                                               mx10_FH1, mx10_FH2, mx10_FH3, mx10_FH4,
                                                               0, 0, 0, 0, -1, "", -1, "")

                    ' Only this branch queues an id in this handler.
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                    Id_PersonaMarca = IdPersona

                    ObjConf.EscribirLog(DirLog, "-", 1)
                    ObjConf.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConf.EscribirLog(DirLog, "Marcacion de Salida Colacion : " & FechasHoras.ToString, 1)

            End Select

            Obj_RegEvento = Nothing

            Call Retorna_MSG("SC")
            Call Imprimir(MSG_Impresora("SC"), FechasHoras)

            ' Closed inside the Try on success; the Catch closes it on failure.
            Conn.Close()

        Catch ex As Exception

            Call Retorna_MSG("CL")

            Conn.Close()


        End Try

        ' The shared closing steps run after success or failure, as in the entry button.
        Call Fin_Marcacion()

        If FlagMarcaRut = True Then

            Call Deshabilita_ModoClave()

        End If

        Id_PersonaMarca = IdPersona

        ObjConf = Nothing

        Control_Activacion = False

        Call control_ActivacionDisplay(True)

    End Sub

End Class
