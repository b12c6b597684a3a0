' Records attendance markings on the display form: an automatic one when the action timer elapses,
' and manual entry and lunch-out markings from two buttons. Each path opens its own OleDb
' connection from strCon, builds an MxCl_RegEventos on it, turns the assignment's four scheduled
' times mx10_FH1 to mx10_FH4 into dates or Nothing, and calls agregar_RegEventos with the marking
' time in the slot for that kind of marking. With ProcesoActivo "AC" a new event row is inserted
' with id 0 and its Identity is kept in Id_RegistroEvento. With "AI" that stored id is passed so
' the existing row is updated. After a successful marking the id is usually queued with
' objSinUnico, a message is shown, a ticket is printed, lines go to the DirLog log and the display
' is re-enabled. IniciaTimerAccion arms the timer, and the buttons switch it off before writing so
' a pending automatic marking does not also run.
Imports System.Math
Imports System.IO 'BKP para Copiar y mover archvos'
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Timers
Imports MxStdBioSign
Imports MxStdBioSign.MxCL_ConfXML
Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form
    '********** Variables Globales de la clase *********'

    '########### VARIABLES CLASES LOCALES DE ASIGNACION, PERSONAL Y TURNO ############'
    '########### VARIABLES DE PROCESOS ################'
    ''' <summary>
    ''' Runs once per start (AutoReset is False) and writes the automatic or failed marking.
    ''' ProcesoActivo and VarEstado select the branch. Any other combination writes nothing and only
    ''' reaches the cleanup at the end.
    ''' </summary>
    Private Sub TimerAccion_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) _
    Handles TimerAccion.Elapsed
        ' This configuration object is used only to append lines to the DirLog log, and it is
        ' released at the end of the handler.
        Dim ObjXml As MxCL_ConfXML = New MxCL_ConfXML(FileConf)
        Dim Control As Boolean = False
        ' The connection stays open across every branch, so Identity and es_completo read the same
        ' session that did the insert or update. It is closed only after the whole Select.
        Dim VarConectionRegEvnt As OleDbConnection = New OleDbConnection
        Dim ObjRegEvtos As MxCl_RegEventos
        VarConectionRegEvnt.ConnectionString = strCon
        VarConectionRegEvnt.Open()
        ObjRegEvtos = New MxCl_RegEventos(VarConectionRegEvnt)

        ' The message panel is shown before anything is written, so the text set later by
        ' Retorna_MSG is visible whatever branch runs.
        swicth_Paneles(MxFr_Display2.Panel_Activo.Panel_Mensaje)
        Dim FH1 As Object
        ' An FH field equal to Nothing stays Nothing, and any other value goes through CDate.
        ' Object is used so that either a date or Nothing can reach agregar_RegEventos. The same
        ' four conversions are repeated in both button handlers.
        If objAsigna.mx10_FH1 = Nothing Then
            FH1 = Nothing
        Else
            FH1 = CDate(objAsigna.mx10_FH1)
        End If
        Dim FH2 As Object
        If objAsigna.mx10_FH2 = Nothing Then
            FH2 = Nothing
        Else
            FH2 = CDate(objAsigna.mx10_FH2)
        End If
        Dim FH3 As Object
        If objAsigna.mx10_FH3 = Nothing Then
            FH3 = Nothing
        Else
            FH3 = CDate(objAsigna.mx10_FH3)
        End If
        Dim FH4 As Object
        If objAsigna.mx10_FH4 = Nothing Then
            FH4 = Nothing
        Else
            FH4 = CDate(objAsigna.mx10_FH4)
        End If
        ' "AC" starts a new event row and "AI" adds to the row already identified by
        ' Id_RegistroEvento. VarEstado then picks the action inside each mode.
        Select Case ProcesoActivo
            Case "AC"
                ' Only the AC mode is guarded. Any failure inside it shows the "CL" message and
                ' then falls through to the common cleanup.
                Try
                    Select Case VarEstado
                        Case "J2"
                            ObjRegEvtos.Fecha_Server = FechasHoras
                            ObjRegEvtos.FechaHoraServer = FechaHoraServer
                            ' An automatic entry on a new row passes 0 as the id. The arguments
                            ' after MX01_Id form two groups of four date slots, and an entry fills
                            ' slot 1 of each group. The -1 before the first empty string is the
                            ' value that exit markings set to 1 or 0.
                            ObjRegEvtos.agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, _
                                                           objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, _
                                                           objAsigna.MX01_Id, FechasHoras, , , , FechasHoras, , , , FH1, FH2, FH3, _
                                                           FH4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)
                            ' Identity is read right after the insert on the same connection, so
                            ' it returns this row's id. Later AI markings pass that id to update
                            ' the row.
                            Id_RegistroEvento = Identity(VarConectionRegEvnt)
                            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                            Retorna_MSG("E")
                            Imprimir(MSG_Impresora("E"), CStr(FechasHoras))
                            ' Control only decides whether the display is reactivated in the
                            ' cleanup after the Select.
                            Control = True
                            Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU ENTRADA'
                            ObjXml.EscribirLog(DirLog, "-", 1)
                            ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                            ObjXml.EscribirLog(DirLog, "Marcacion Automatica de Entrada : " & FechasHoras.ToString, 1)
                            Id_PersonaMarca = CLng(IdPersona)
                        ' E2 records a failed marking through MxCl_EvnFallido on the same
                        ' connection, keyed by Id_AsigTurno. Reinicio_Form clears the labels and
                        ' shows "RT". Control stays False, so the display is not reactivated here.
                        Case "E2"
                            Dim ObjEvtFallido As New MxCl_EvnFallido(VarConectionRegEvnt)
                            ObjEvtFallido.Fecha_Server = FechasHoras
                            ObjEvtFallido.FechaHoraServer = FechaHoraServer
                            ObjEvtFallido.agregar_RegFallidos(0, ObjConfXML.IDCliente, ObjConfXML.IDPunto, CLng(objPersonal.idSucursal), Id_AsigTurno, FechasHoras)
                            ObjEvtFallido = Nothing
                            Reinicio_Form()
                    End Select
                Catch ex As Exception
                    Retorna_MSG("CL")
                End Try

            Case "AI"
                Select Case VarEstado
                    ' D3 records a failed marking with FechasHoras and shows "DM". Nothing is
                    ' queued and Control stays False.
                    Case "D3"
                        Dim ObjEvtFallido As New MxCl_EvnFallido(VarConectionRegEvnt)
                        ObjEvtFallido.Fecha_Server = FechasHoras
                        ObjEvtFallido.FechaHoraServer = FechaHoraServer
                        ObjEvtFallido.agregar_RegFallidos(0, ObjConfXML.IDCliente, ObjConfXML.IDPunto, CLng(objPersonal.idSucursal), Id_AsigTurno, FechasHoras)
                        Retorna_MSG("DM")
                        ObjEvtFallido = Nothing
                    Case "E3"
                        ' Marcacion_Automatica decides which slot of the existing row receives the
                        ' time. The row itself comes from Id_RegistroEvento, set by an earlier AC
                        ' insert.
                        Select Case Marcacion_Automatica
                            Case Horarios_Marcacion.Marcacion_Entrada
                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = CStr(FechasHoras)
                                ObjRegEvtos.Fecha_Server = FechasHoras
                                ObjRegEvtos.FechaHoraServer = FechaHoraServer
                                ' Updates the stored row and passes 0 for the client, sucursal,
                                ' empresa and person ids. The time goes in slot 1 of both groups,
                                ' which are argument positions 8 and 12.
                                ObjRegEvtos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, FechasHoras, , , , FechasHoras, , , , FH1, FH2, FH3, FH4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)
                                Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU ENTRADA'
                                ' Only the automatic entry clears Control_Activacion inside its
                                ' branch. The cleanup clears it again whenever Control is True.
                                Control_Activacion = False
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                Retorna_MSG("E")
                                Imprimir(MSG_Impresora("E"), CStr(FechasHoras))
                                Control = True
                                Id_PersonaMarca = CLng(IdPersona)
                                ObjXml.EscribirLog(DirLog, "-", 1)
                                ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                                ObjXml.EscribirLog(DirLog, "Marcacion Automatica de Entrada : " & FechasHoras.ToString, 1)
                            Case Horarios_Marcacion.Marcacion_Salida_Colacion
                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = CStr(FechasHoras)
                                ObjRegEvtos.Fecha_Server = FechasHoras
                                ObjRegEvtos.FechaHoraServer = FechaHoraServer
                                ' A lunch-out marking puts the time in slot 2 of each group, which
                                ' are positions 9 and 13, leaving the entry slots untouched.
                                ObjRegEvtos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, , FechasHoras, , , , FechasHoras, , , FH1, FH2, FH3, FH4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)
                                Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU SALIDA COLACION'
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento) 'BKP' 
                                Retorna_MSG("SC")
                                Imprimir(MSG_Impresora("SC"), CStr(FechasHoras))
                                Control = True
                                Id_PersonaMarca = CLng(IdPersona)
                                ObjXml.EscribirLog(DirLog, "-", 1)
                                ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                                ObjXml.EscribirLog(DirLog, "Marcacion Automatica de Salida Colacion : " & FechasHoras.ToString, 1)
                            Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = CStr(FechasHoras)
                                ObjRegEvtos.Fecha_Server = FechasHoras
                                ObjRegEvtos.FechaHoraServer = FechaHoraServer
                                ' A lunch-return marking uses slot 3 of each group, which are
                                ' positions 10 and 14.
                                ObjRegEvtos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, , , FechasHoras, , , , FechasHoras, , FH1, FH2, FH3, FH4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto)
                                Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU ENTRADA COLACION'
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                Retorna_MSG("EC")
                                Imprimir(MSG_Impresora("EC"), CStr(FechasHoras))
                                Control = True
                                Id_PersonaMarca = CLng(IdPersona)
                                ObjXml.EscribirLog(DirLog, "-", 1)
                                ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                                ObjXml.EscribirLog(DirLog, "Marcacion Automatica de Entrada Colacion : " & FechasHoras.ToString, 1)
                            Case Horarios_Marcacion.Marcacion_Salida
                                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                lblPersona.Text = objPersonal.Nombre & " " & objPersonal.APaterno & " " & objPersonal.AMaterno
                                lblHora.Text = CStr(FechasHoras)
                                ObjRegEvtos.Fecha_Server = FechasHoras
                                ObjRegEvtos.FechaHoraServer = FechaHoraServer

                                ' An exit uses slot 4 of each group, positions 11 and 15.
                                ' es_completo is checked on the same connection. When it returns
                                ' True, the flag argument is 1 and calculos_Registros runs for the
                                ' row with the person's empresa and personal ids. Otherwise the
                                ' flag is 0. Entry and lunch markings always pass -1 there.
                                If es_completo(Id_RegistroEvento, VarConectionRegEvnt) Then
                                    ObjRegEvtos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, , , , FechasHoras, , , , FechasHoras, FH1, FH2, _
                                                                 FH3, FH4, 0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto)
                                    calculos_Registros(Id_RegistroEvento, CLng(objPersonal.idEmpresa), CLng(objPersonal.IdPersonal), VarConectionRegEvnt)
                                Else
                                    ObjRegEvtos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, , , , FechasHoras, , , , FechasHoras, FH1, FH2, _
                                                                 FH3, FH4, 0, 0, 0, 0, 0, "", -1, "", ObjConfXML.IDPunto)
                                End If
                                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                Retorna_MSG("S")
                                Imprimir(MSG_Impresora("S"), CStr(FechasHoras))
                                Control = True
                                Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU SALIDA'
                                ObjXml.EscribirLog(DirLog, "-", 1)
                                ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                                ObjXml.EscribirLog(DirLog, "Marcacion Automatica de Salida : " & FechasHoras.ToString, 1)
                            ' Unlike D3 and E2, this failed marking takes its times from
                            ' FechaHoraReal(). That function is called twice, so Fecha_Server and
                            ' the stored time come from separate calls.
                            Case Horarios_Marcacion.Marcacion_Nula
                                Dim ObjEvtFallido As New MxCl_EvnFallido(VarConectionRegEvnt)
                                ObjEvtFallido.Fecha_Server = FechaHoraReal()
                                ObjEvtFallido.FechaHoraServer = FechaHoraServer
                                ObjEvtFallido.agregar_RegFallidos(0, ObjConfXML.IDCliente, ObjConfXML.IDPunto, CLng(objPersonal.idSucursal), Id_AsigTurno, FechaHoraReal())
                                Control_Activacion = False
                                Retorna_MSG("DM")
                                ObjEvtFallido = Nothing
                        End Select
                End Select
        End Select
        ' Cleanup runs for every branch, including those that wrote nothing. The timer is disabled
        ' and the connection is closed. Key mode is left if FlagMarcaRut is set, and the display
        ' is reactivated only when a marking was written.
        ObjRegEvtos = Nothing
        ApagaTimerAccion() 'BKP' 
        'Cerrar la Base de Datos
        VarConectionRegEvnt.Close()
        If FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If
        If Control Then
            Control_Activacion = False
            control_ActivacionDisplay(True)
        End If
        ' VarEstado is cleared so that a later timer start cannot repeat this action with a stale
        ' state.
        VarEstado = ""
        ObjXml = Nothing
    End Sub
    ''' <summary>
    ''' Used after a failed automatic entry. It blanks the person and shift labels and shows the
    ''' "RT" message on the message panel.
    ''' </summary>
    Private Sub Reinicio_Form()
        lblPersona.Text = ""
        lblTurno.Text = ""
        swicth_Paneles(MxFr_Display2.Panel_Activo.Panel_Mensaje)
        Retorna_MSG("RT")
    End Sub
    ''' <summary>
    ''' AutoReset False makes Elapsed fire only once per start. Stopping an enabled timer before
    ''' Start restarts the interval from zero instead of keeping the remaining time.
    ''' </summary>
    Private Sub IniciaTimerAccion()
        TimerAccion.AutoReset = False
        If TimerAccion.Enabled Then
            TimerAccion.Stop()
        End If
        TimerAccion.Start()
    End Sub
    ''' <summary>
    ''' Setting Enabled to False cancels a pending Elapsed. The buttons call this first, and the
    ''' handler calls it during its own cleanup.
    ''' </summary>
    Private Sub ApagaTimerAccion()
        TimerAccion.Enabled = False
    End Sub
    Private Sub btnEntrada_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEntrada.Click
        'BKP Control para registrar todos los eventos o entradas al display incluso las presionadas por el cliente
        '    @sRut, @IDCliente, @IdFaena, @IdEmpresa, @IDTurno, @IdPersona, 
        '@Fecha, @FH_MarcaCliente, @FH_OptimaHN, @Direccion_IP, @FechaHoraServer, 
        '@Id_CodEvento, @Turno_Programado_d1, @Turno_Programado_d2, @Turno_Programado_d3, 
        '@Turno_Programado_d4, @ConMarca, @Id_AsigTurno, @Id_MarcaOriginal, @Id_TxOrigen, @IdTerminal, @IdPunto

        Dim VarConectionRegEvnt As OleDbConnection = New OleDbConnection
        ' A separate connection is opened for the button. Both the success path and the Catch
        ' close it.
        VarConectionRegEvnt.ConnectionString = strCon
        VarConectionRegEvnt.Open()
        Dim ObjRegEvtos As MxCl_RegEventos = New MxCl_RegEventos(VarConectionRegEvnt)
        Dim ObjXml As MxCL_ConfXML = New MxCL_ConfXML(FileConf)
        'BKP****' Paramos el Timer '
        ApagaTimerAccion()
        ' The message panel is shown before writing, just as in the timer handler.
        swicth_Paneles(MxFr_Display2.Panel_Activo.Panel_Mensaje)
        ' Any failure in the write, Identity or queueing shows "CL" instead of "E". Execution then
        ' continues to Fin_Marcacion and to reactivating the display.
        Try
            ObjRegEvtos.Fecha_Server = FechasHoras
            ObjRegEvtos.FechaHoraServer = FechaHoraServer

            Select Case ProcesoActivo
                Case "AC"
                    Dim FH1 As Object
                    If objAsigna.mx10_FH1 = Nothing Then
                        FH1 = Nothing
                    Else
                        FH1 = CDate(objAsigna.mx10_FH1)
                    End If
                    Dim FH2 As Object
                    If objAsigna.mx10_FH2 = Nothing Then
                        FH2 = Nothing
                    Else
                        FH2 = CDate(objAsigna.mx10_FH2)
                    End If
                    Dim FH3 As Object
                    If objAsigna.mx10_FH3 = Nothing Then
                        FH3 = Nothing
                    Else
                        FH3 = CDate(objAsigna.mx10_FH3)
                    End If
                    Dim FH4 As Object
                    If objAsigna.mx10_FH4 = Nothing Then
                        FH4 = Nothing
                    Else
                        FH4 = CDate(objAsigna.mx10_FH4)
                    End If
                    ' In AC mode a new row is inserted. If the assignment's client id is 0,
                    ' IDCLIENTE is read from the FileConf file and converted with CDbl. If MX01_Id
                    ' is 0, IdPersonal is used instead. IIf evaluates both arms, so the XML value
                    ' is read even when it is not used.
                    ObjRegEvtos.agregar_RegEventos(0, _
                                            IIf(objAsigna.MX00_IDCLIENTE = 0, CDbl(ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE")), objAsigna.MX00_IDCLIENTE), _
                                            objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, _
                                            IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id), FechasHoras, , , , FechasHoras, , , , FH1, FH2, FH3, FH4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto) 'BKP filtro(0,compat rut,)
                    Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU ENTRADA'
                    ObjXml.EscribirLog(DirLog, "-", 1)
                    ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                    ObjXml.EscribirLog(DirLog, "Marcacion de Entrada : " & FechasHoras.ToString, 1)
                Case "AI"
                    ' Passes Id_RegistroEvento with all other ids as 0.
                    ObjRegEvtos.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0, 0, 0, FechasHoras, , , , FechasHoras, , , , , , , , 0, 0, 0, 0, -1, "", -1, "", 0)
                    Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU ENTRADA'
                    ObjXml.EscribirLog(DirLog, "-", 1)
                    ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                    ObjXml.EscribirLog(DirLog, "Marcacion de Entrada : " & FechasHoras.ToString, 1)
            End Select
            ' After an insert (AC) Identity is read on the same open connection, before Close.
            ' The value becomes the row that later lunch and exit markings update, since they pass
            ' Id_RegistroEvento as the first argument instead of 0.
            If ProcesoActivo = "AC" Then Id_RegistroEvento = CLng(Identity(VarConectionRegEvnt, Nothing))
            ' The id is queued in both modes. In AC it is the one just read by Identity, and in AI
            ' it is the stored one.
            objSinUnico.Agregar_RegaCola(Id_RegistroEvento) 'BKP' 
            ObjRegEvtos = Nothing
            VarConectionRegEvnt.Close()
            ' The success message and the printed ticket come only after the connection is closed.
            ' A printing error is still caught and shows "CL".
            Retorna_MSG("E")
            Imprimir(MSG_Impresora("E"), CStr(FechasHoras))
        Catch Ex As Exception
            VarConectionRegEvnt.Close()
            Retorna_MSG("CL")
        End Try
        ' Runs after both success and failure. Control_Activacion is cleared and the display
        ' re-enabled unconditionally, unlike the timer path, which does this only when a marking
        ' was written.
        Fin_Marcacion() ' BKP'
        If FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If
        ObjXml = Nothing
        Id_PersonaMarca = CLng(IdPersona)
        Control_Activacion = False
        control_ActivacionDisplay(True)
    End Sub
    ''' <summary>
    ''' The manual lunch-out marking follows the same sequence as btnEntrada but puts the time in
    ''' slot 2 of each date group.
    ''' </summary>
    Private Sub BtnSalColacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalColacion.Click
        Dim ObjXml As MxCL_ConfXML = New MxCL_ConfXML(FileConf)
        Dim VarConectionRegEvnt As OleDbConnection = New OleDbConnection
        VarConectionRegEvnt.ConnectionString = strCon
        VarConectionRegEvnt.Open()
        Dim ObjRegEvtos As MxCl_RegEventos = New MxCl_RegEventos(VarConectionRegEvnt)
        'BKP****' Paramos el Timer '
        ApagaTimerAccion()
        swicth_Paneles(MxFr_Display2.Panel_Activo.Panel_Mensaje)

        Try
            ObjRegEvtos.Fecha_Server = FechasHoras
            ObjRegEvtos.FechaHoraServer = FechaHoraServer
            Dim FH1 As Object
            If objAsigna.mx10_FH1 = Nothing Then
                FH1 = Nothing
            Else
                FH1 = CDate(objAsigna.mx10_FH1)
            End If
            Dim FH2 As Object
            If objAsigna.mx10_FH2 = Nothing Then
                FH2 = Nothing
            Else
                FH2 = CDate(objAsigna.mx10_FH2)
            End If
            Dim FH3 As Object
            If objAsigna.mx10_FH3 = Nothing Then
                FH3 = Nothing
            Else
                FH3 = CDate(objAsigna.mx10_FH3)
            End If
            Dim FH4 As Object
            If objAsigna.mx10_FH4 = Nothing Then
                FH4 = Nothing
            Else
                FH4 = CDate(objAsigna.mx10_FH4)
            End If
            Select Case ProcesoActivo
                Case "AC"
                    ' In AC the same client and person fallbacks as btnEntrada apply, but the
                    ' configuration value is passed as read, without CDbl. Slot 2 gets FechasHoras
                    ' at positions 9 and 13.
                    ObjRegEvtos.agregar_RegEventos(0, _
                                            IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE), _
                                            objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, _
                                            IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id), , FechasHoras, , , , FechasHoras, , , FH1, FH2, FH3, FH4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto) 'BKP filtro(0,compat rut,)
                    Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU SALIDA COLACION'
                    ObjXml.EscribirLog(DirLog, "-", 1)
                    ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                    ObjXml.EscribirLog(DirLog, "Marcacion de Salida Colacion : " & FechasHoras.ToString, 1)
                Case "AI"
                    ' In AI the stored row is updated in slot 2. All other ids except MX04_ID and
                    ' mx10_ID are sent as 0, and the last argument is 0.
                    ObjRegEvtos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, , FechasHoras, , , , FechasHoras, , , FH1, FH2, FH3, FH4, 0, 0, 0, 0, -1, "", -1, "", 0)
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento) 'BKP' 
                    Id_PersonaMarca = CLng(IdPersona) 'BKP PERMITE CONTROLAR LA IMPRESION SI LA PERSONA MARCA SU SALIDA COLACION'
                    ObjXml.EscribirLog(DirLog, "-", 1)
                    ObjXml.EscribirLog(DirLog, "ID Persona : " & CStr(objPersonal.IdPersonal), 1)
                    ObjXml.EscribirLog(DirLog, "Marcacion de Salida Colacion : " & FechasHoras.ToString, 1)
            End Select
            ' The message and print come before Close here, so a printing failure reaches the
            ' Catch with the connection still open, and the Catch closes it.
            ObjRegEvtos = Nothing
            Retorna_MSG("SC")
            Imprimir(MSG_Impresora("SC"), CStr(FechasHoras))
            VarConectionRegEvnt.Close()
        Catch ex As Exception
            Retorna_MSG("CL")
            VarConectionRegEvnt.Close()
        End Try
        ' As in btnEntrada, key mode is left and the display is reactivated whether or not the
        ' write succeeded.
        Fin_Marcacion() ' BKP'
        If FlagMarcaRut Then
            Deshabilita_ModoClave()
        End If
        Id_PersonaMarca = CLng(IdPersona)
        ObjXml = Nothing
        Control_Activacion = False
        control_ActivacionDisplay(True)
    End Sub
End Class
