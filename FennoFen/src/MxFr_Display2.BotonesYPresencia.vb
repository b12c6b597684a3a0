' Records attendance markings from a clock-in form and updates its screen. AlgPresencia runs when
' a person is identified: it resets Id_RegistroEvento to 0 and ProcesoActivo to "AC", then writes
' an event row, queues its id with objSinUnico and ends the marking. The meal-break entry button
' and the exit button each open their own OleDb connection and write through MxCl_RegEventos. They
' insert a new row under "AC" and update the row in Id_RegistroEvento under "AI". Exit also asks
' es_completo whether the day's row is complete before calling MxFc_Calculos.calculos_Registros.
' swicth_Paneles swaps the button panel and the message panel around every marking.
Imports System.Windows.Forms
Imports ADODB
Imports FennoFen.Mx_Def_Generales
Imports MxStdBioSign
Imports MxSincronizacion

Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form

#Region "Declaración de Objetos"

#End Region

#Region "Metodos y Eventos Propios"
    ''' <summary>
    ''' Handles the meal-break entry marking. The connection is opened before the Try, so a failure
    ''' to open is not turned into the "CL" message. ObjConfArchivo is used here only for writing
    ''' the log.
    ''' </summary>
    Private Sub BtnEntColacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEntColacion.Click
        Dim ObjConfArchivo As New MxCL_ConfXML(FileConf)
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim ObjRegEventos As MxCl_RegEventos

        'Archivo de configuracion
        conn = New System.Data.OleDb.OleDbConnection()
        conn.ConnectionString = strCon
        conn.Open()

        ObjRegEventos = New MxCl_RegEventos(conn)
        ' Stopping the action timer and showing the message panel hides PnlBtn before any database
        ' work, so no second button press can start while this marking is being written.
        ApagaTimerAccion()
        Call swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Try
            ' Untyped locals, so each is an Object holding either Nothing or a Date, passed as the
            ' four assigned shift times in every agregar_RegEventos call below.
            Dim _FH1, _FH2, _FH3, _FH4

            ' An unset assignment time stays Nothing and is never passed to CDate. A set one is
            ' converted to a Date. The same pattern repeats for FH2 to FH4.
            If objAsigna.mx10_FH1 = Nothing Then
                _FH1 = Nothing
            Else
                _FH1 = CDate(objAsigna.mx10_FH1)
            End If

            If objAsigna.mx10_FH2 = Nothing Then
                _FH2 = Nothing
            Else
                _FH2 = CDate(objAsigna.mx10_FH2)
            End If

            If objAsigna.mx10_FH3 = Nothing Then
                _FH3 = Nothing
            Else
                _FH3 = CDate(objAsigna.mx10_FH3)
            End If

            If objAsigna.mx10_FH4 = Nothing Then
                _FH4 = Nothing
            Else
                _FH4 = CDate(objAsigna.mx10_FH4)
            End If

            ' Both server time values are set on the recorder before agregar_RegEventos, so the
            ' call that follows sees this marking's time.
            ObjRegEventos.Fecha_Server = Me.FechasHoras
            ObjRegEventos.FechaHoraServer = FechaHoraServer

            ' "AC" inserts with 0 as the first argument and with the client, branch, company and
            ' person ids. "AI" passes Id_RegistroEvento with Nothing for those ids and then queues
            ' the id for sync. In both, the marking time goes in the 10th and 14th positions, and
            ' the 24th argument is -1.
            Select Case (Me.ProcesoActivo)
                Case "AC"

                    ' IIf evaluates both branches, so the IDCLIENTE value is read from the config
                    ' file even when objAsigna has a client id. For example, MX00_IDCLIENTE = 0
                    ' uses the config value through CDbl, and MX01_Id = 0 falls back to
                    ' objPersonal.IdPersonal.
                    ObjRegEventos.agregar_RegEventos( _
                   0, _
                   CDbl(IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE)), _
                   objAsigna.MX04_ID, _
                   objPersonal.idSucursal, _
                   objPersonal.idEmpresa, _
                   objAsigna.mx10_ID, _
                   IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id), _
                   Nothing, _
                   Nothing, _
                   Me.FechasHoras, _
                   Nothing, _
                   Nothing, _
                   Nothing, _
                   Me.FechasHoras, _
                   Nothing, _
                   _FH1, _
                   _FH2, _
                   _FH3, _
                   _FH4, _
                   0, _
                   0, _
                   0, _
                   0, _
                   -1, _
                   "", _
                   -1, _
                   "", _
                   ObjConfXML.IDPunto, Nothing, 0, 0)

                    Id_PersonaMarca = IdPersona
                    ObjConfArchivo.EscribirLog(DirLog, "-", 1)
                    ObjConfArchivo.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConfArchivo.EscribirLog(DirLog, "Marcacion de Entrada Colacion: " & Me.FechasHoras.ToString, 1)

                Case "AI"

                    ObjRegEventos.agregar_RegEventos( _
                   Id_RegistroEvento, _
                   Nothing, _
                   objAsigna.MX04_ID, _
                   Nothing, _
                   Nothing, _
                   objAsigna.mx10_ID, _
                   Nothing, _
                   Nothing, _
                   Nothing, _
                   Me.FechasHoras, _
                   Nothing, _
                   Nothing, _
                   Nothing, _
                   Me.FechasHoras, _
                   Nothing, _
                   _FH1, _
                   _FH2, _
                   _FH3, _
                   _FH4, _
                   0, _
                   0, _
                   0, _
                   0, _
                   -1, _
                   "", _
                   -1, _
                   "", _
                   0, Nothing, 0, 0)

                    ' Only the "AI" path queues the row id here. The "AC" insert does not read
                    ' back its new id.
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                    Id_PersonaMarca = IdPersona
                    ObjConfArchivo.EscribirLog(DirLog, "-", 1)
                    ObjConfArchivo.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    ObjConfArchivo.EscribirLog(DirLog, "Marcacion de Entrada Colacion: " & Me.FechasHoras.ToString, 1)
            End Select



            ' The "EC" message and the printed ticket appear only when every step above succeeded.
            ' Any exception shows "CL" instead. The connection is closed on both paths.
            ObjRegEventos = Nothing
            Call Retorna_MSG("EC")
            Call Imprimir(MSG_Impresora("EC"), CStr(FechasHoras))
            conn.Close()
        Catch ex As Exception
            Retorna_MSG("CL")
            conn.Close()
        End Try

        ' Runs whether or not the Try failed. It ends the marking, leaves key-entry mode if it was
        ' used, clears Control_Activacion and re-enables the display. Id_PersonaMarca is set here
        ' as well, so it is updated even on failure.
        Call Fin_Marcacion()
        If FlagMarcaRut Then
            Call Deshabilita_ModoClave()
        End If

        Id_PersonaMarca = IdPersona
        ObjConfArchivo = Nothing
        Control_Activacion = False
        Call control_ActivacionDisplay(True)
    End Sub

    ''' <summary>
    ''' Handles the exit marking with the same connection, panel and shift-time steps as meal-break
    ''' entry. Here the marking time goes in the 11th and 15th positions of agregar_RegEventos.
    ''' es_completo then decides whether the hours calculation runs.
    ''' </summary>
    Private Sub BtnSalida_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalida.Click
        Dim ObjConfArchivo As New MxCL_ConfXML(FileConf)
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim ObjRegEventos As MxCl_RegEventos

        'Archivo de configuracion
        conn = New System.Data.OleDb.OleDbConnection()
        conn.ConnectionString = strCon
        conn.Open()

        ObjRegEventos = New MxCl_RegEventos(conn)
        ApagaTimerAccion()
        Call swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Try
            Dim _FH1, _FH2, _FH3, _FH4
            If objAsigna.mx10_FH1 = Nothing Then
                _FH1 = Nothing
            Else
                _FH1 = CDate(objAsigna.mx10_FH1)
            End If

            If objAsigna.mx10_FH2 = Nothing Then
                _FH2 = Nothing
            Else
                _FH2 = CDate(objAsigna.mx10_FH2)
            End If

            If objAsigna.mx10_FH3 = Nothing Then
                _FH3 = Nothing
            Else
                _FH3 = CDate(objAsigna.mx10_FH3)
            End If

            If objAsigna.mx10_FH4 = Nothing Then
                _FH4 = Nothing
            Else
                _FH4 = CDate(objAsigna.mx10_FH4)
            End If

            ObjRegEventos.Fecha_Server = Me.FechasHoras
            ObjRegEventos.FechaHoraServer = FechaHoraServer

            Select Case (Me.ProcesoActivo)
                Case "AC"
                    ' AndAlso stops es_completo from being queried when the id is 0, which is the
                    ' value AlgPresencia leaves behind. For a complete row, the new row's id is
                    ' read back and the calculation runs on it. Otherwise the same insert is done
                    ' with neither step.
                    If Id_RegistroEvento <> 0 AndAlso es_completo(Id_RegistroEvento, conn) Then

                        ObjRegEventos.agregar_RegEventos( _
                          Nothing, _
                          CDbl(IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE)), _
                          objAsigna.MX04_ID, _
                          objPersonal.idSucursal, _
                          objPersonal.idEmpresa, _
                          objAsigna.mx10_ID, _
                          IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id), _
                          Nothing, _
                          Nothing, _
                          Nothing, _
                          Me.FechasHoras, _
                          Nothing, _
                          Nothing, _
                          Nothing, _
                          Me.FechasHoras, _
                          _FH1, _
                          _FH2, _
                          _FH3, _
                          _FH4, _
                          0, _
                          0, _
                          0, _
                          0, _
                          0, _
                          "", _
                          -1, _
                          "", _
                          ObjConfXML.IDPunto, Nothing, 0, 0)
                        ' The id is read on the same connection right after the insert, so it
                        ' belongs to the row just written. calculos_Registros then receives that
                        ' id.
                        Id_RegistroEvento = Identity(conn, Nothing)

                        'Se Requiere el numero del registro actual
                        Call MxFc_Calculos.calculos_Registros(Id_RegistroEvento, CLng(objPersonal.idEmpresa), CLng(objPersonal.IdPersonal), conn)

                        Id_PersonaMarca = IdPersona
                        ObjConfArchivo.EscribirLog(DirLog, "-", 1)
                        ObjConfArchivo.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfArchivo.EscribirLog(DirLog, "Marcacion de Salida : " & Me.FechasHoras.ToString, 1)

                    Else
                        ObjRegEventos.agregar_RegEventos( _
                            Nothing, _
                            CDbl(IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE)), _
                            objAsigna.MX04_ID, _
                            objPersonal.idSucursal, _
                            objPersonal.idEmpresa, _
                            objAsigna.mx10_ID, _
                            IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id), _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Me.FechasHoras, _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Me.FechasHoras, _
                            _FH1, _
                            _FH2, _
                            _FH3, _
                            _FH4, _
                            0, _
                            0, _
                            0, _
                            0, _
                            0, _
                            "", _
                            -1, _
                            "", _
                            ObjConfXML.IDPunto, Nothing, 0, 0)


                        Id_PersonaMarca = IdPersona
                        ObjConfArchivo.EscribirLog(DirLog, "-", 1)
                        ObjConfArchivo.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfArchivo.EscribirLog(DirLog, "Marcacion de Salida : " & Me.FechasHoras.ToString, 1)

                    End If

                Case "AI"
                    ' In "AI", es_completo is checked against the row that is about to be updated.
                    ' The two calls differ only in the 24th argument: 1 when complete and 0
                    ' otherwise. Only the complete case runs calculos_Registros.
                    If es_completo(Id_RegistroEvento, conn) Then

                        ObjRegEventos.agregar_RegEventos( _
                            Id_RegistroEvento, _
                            Nothing, _
                            objAsigna.MX04_ID, _
                            Nothing, _
                            Nothing, _
                            objAsigna.mx10_ID, _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Me.FechasHoras, _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Me.FechasHoras, _
                            _FH1, _
                            _FH2, _
                            _FH3, _
                            _FH4, _
                            0, _
                            0, _
                            0, _
                            0, _
                            1, _
                            "", _
                            -1, _
                            "", _
                            0, Nothing, 0, 0)

                        Call MxFc_Calculos.calculos_Registros(Id_RegistroEvento, CLng(objPersonal.idEmpresa), CLng(objPersonal.IdPersonal), conn)

                        Id_PersonaMarca = IdPersona
                        ObjConfArchivo.EscribirLog(DirLog, "-", 1)
                        ObjConfArchivo.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfArchivo.EscribirLog(DirLog, "Marcacion de Salida : " & Me.FechasHoras.ToString, 1)
                    Else
                        ObjRegEventos.agregar_RegEventos( _
                            Id_RegistroEvento, _
                            Nothing, _
                            objAsigna.MX04_ID, _
                            Nothing, _
                            Nothing, _
                            objAsigna.mx10_ID, _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Me.FechasHoras, _
                            Nothing, _
                            Nothing, _
                            Nothing, _
                            Me.FechasHoras, _
                            _FH1, _
                            _FH2, _
                            _FH3, _
                            _FH4, _
                            0, _
                            0, _
                            0, _
                            0, _
                            0, _
                            "", _
                            -1, _
                            "", _
                            0, Nothing, 0, 0)

                        Id_PersonaMarca = IdPersona
                        ObjConfArchivo.EscribirLog(DirLog, "-", 1)
                        ObjConfArchivo.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        ObjConfArchivo.EscribirLog(DirLog, "Marcacion de Salida : " & Me.FechasHoras.ToString, 1)
                    End If

                    ' Outside the If, so the updated row is queued for sync whether or not it was
                    ' complete.
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

            End Select

            ObjRegEventos = Nothing
            ' "S" is shown and printed only on success. The Catch shows "CL" and prints nothing.
            Call Retorna_MSG("S")
            Call Imprimir(MSG_Impresora("S"), CStr(FechasHoras))
            conn.Close()
        Catch ex As Exception
            Retorna_MSG("CL")
            conn.Close()
        End Try

        Call Fin_Marcacion()
        If FlagMarcaRut Then
            Call Deshabilita_ModoClave()
        End If
        Id_PersonaMarca = IdPersona

        ObjConfArchivo = Nothing
        Control_Activacion = False
        Call control_ActivacionDisplay(True)
    End Sub

    ''' <summary>
    ''' Leaves key-entry mode before stopping the timer and calling Apagate, so the form is not left
    ''' in that mode.
    ''' </summary>
    Private Sub ptbApagate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbApagate.Click
        If Me.FlagMarcaRut Then
            Call Deshabilita_ModoClave()
        End If
        Call ApagaTimerAccion()
        Apagate()
    End Sub

    ''' <summary>
    ''' False shows the "E" message panel and returns early without touching tmrIngreso. True shows
    ''' the buttons and starts tmrIngreso.
    ''' </summary>
    Private Sub Desabilita_Habilita_Todo(ByVal Tipo As Boolean)
        If Tipo = False Then
            Call Retorna_MSG("E")
            Call swicth_Paneles(Panel_Activo.Panel_Mensaje)
            Return
        End If
        Call swicth_Paneles(Panel_Activo.Panel_Botones)
        tmrIngreso.Enabled = True
    End Sub

    ''' <summary>
    ''' Turns off both meal-break buttons and leaves entry and exit available, then shows the
    ''' buttons with tmrIngreso running.
    ''' </summary>
    Private Sub DesabilitaColacion()
        BtnSalColacion.Enabled = False
        BtnEntColacion.Enabled = False
        BtnSalida.Enabled = True
        btnEntrada.Enabled = True
        Call swicth_Paneles(Panel_Activo.Panel_Botones)
        tmrIngreso.Enabled = True
    End Sub

    ''' <summary>
    ''' Declared without a return type and never assigns a result, so it returns Nothing as an
    ''' Object. Every caller uses it only as a statement. Both cases clear LblMensaje. Any other
    ''' Panel_Activo value changes nothing.
    ''' </summary>
    Public Function swicth_Paneles(ByVal Panel As Panel_Activo)
        Select Case Panel
            Case Panel_Activo.Panel_Botones
                LblMensaje.Text = ""
                PnlBtn.Visible = True
                pnlMsg.Visible = False
            Case Panel_Activo.Panel_Mensaje
                LblMensaje.Text = ""
                pnlMsg.Visible = True
                ' The message panel is moved onto the button panel's spot, so it appears in the
                ' same place the buttons occupied.
                pnlMsg.Location = PnlBtn.Location
                PnlBtn.Visible = False
        End Select
    End Function

    ''' <summary>
    ''' Starts at True and returns False only when a needed time is missing on the MX13_REG_EVENTO
    ''' row with the given id. The connection is used but not reassigned or closed.
    ''' </summary>
    Private Function es_completo(ByVal Id_Registro As Long, ByRef objConeccion As System.Data.OleDb.OleDbConnection) As Boolean
        Dim Tbl_BD As DataTable
        Dim sql As String
        Dim da As System.Data.OleDb.OleDbDataAdapter

        Tbl_BD = New DataTable
        es_completo = True

        ' OleDb binds "?" by position, so the name "MX13_ID" given to the parameter below only
        ' labels the single value.
        sql = "Select * From MX13_REG_EVENTO  Where MX13_ID=? "

        da = New System.Data.OleDb.OleDbDataAdapter(sql, objConeccion)
        da.SelectCommand.Parameters.Add("MX13_ID", Id_Registro)

        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(Tbl_BD)
        da.Dispose()
        da = Nothing

        ' With MX10_ASIGTURNO set and both FH2_TURNO and FH3_TURNO set, FH3, FH2 and FH1 are
        ' checked in that order. Each returns False when both the plain and the _REAL column are
        ' null. Otherwise only FH1 is checked that way.
        If Tbl_BD.Rows.Count > 0 Then
            'hay Marcas asignadas

            If Not IsDBNull(Tbl_BD.Rows(0).Item("MX10_ASIGTURNO")) Then
                'Caso de que si exista una asigancion de Colaciones
                If Not IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH3_TURNO")) And Not IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH2_TURNO")) Then
                    'Tiene Entrada y Salida de Turno, se analizaran las demas desde arriba hacia abajo

                    'Caso de Salida de Colacion
                    If IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH3")) And IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH3_REAL")) Then
                        Return False
                    End If

                    'Caso de Entrada de Colacion
                    If IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH2")) And IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH2_REAL")) Then
                        Return False
                    End If

                    'Caso de Entrada de turno (Aunque es segura)
                    If IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH1")) And IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH1_REAL")) Then
                        Return False
                    End If

                Else
                    'No tiene definido Entrada y Salida de Turno 
                    If IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH1")) And IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH1_REAL")) Then
                        Return False
                    End If
                End If

            Else
                'No tiene Asignado Colaciones
                If IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH1")) Then
                    Return False
                Else
                    If Not IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH2")) And IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH3")) Then
                        Return False
                    ElseIf IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH2")) And Not IsDBNull(Tbl_BD.Rows(0).Item("MX13_FH3")) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If
        End If

        ' Reached when no row matches the id, or when the assigned-shift checks all pass. The
        ' function then returns its default True.
        Tbl_BD = Nothing

    End Function

    ''' <summary>
    ''' Returns FechaCadena1 minus FechaCadena2 in whole minute boundaries, as DateDiff counts them.
    ''' For example, FechaCadena2 "08:00" and FechaCadena1 "08:45" give 45. A blank or whitespace
    ''' string on either side gives 0. Text that CDate cannot parse throws.
    ''' </summary>
    Private Function date_diferencia(ByVal FechaCadena1 As String, ByVal FechaCadena2 As String) As Long
        'Entrega la diferencia en Minutos entre dos fechas
        Dim Minutos As Long
        Minutos = 0
        If FechaCadena1.Trim <> "" And FechaCadena2.Trim <> "" Then
            If FechaCadena1.Trim <> "" And FechaCadena2.Trim = "" Then

            ElseIf FechaCadena2.Trim <> "" And FechaCadena1.Trim = "" Then

            Else
                Minutos = DateDiff(DateInterval.Minute, CDate(FechaCadena2), CDate(FechaCadena1))
            End If
        End If


        Return Minutos
    End Function

    ''' <summary>
    ''' Runs once the person is identified. The resets below make sure a later button press sees
    ''' "AC" with no current row id. TA and RegAsig select one of three paths. Each path ends the
    ''' marking itself.
    ''' </summary>
    Private Sub AlgPresencia(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As DateTime, ByRef cnbase As OleDb.OleDbConnection)
        Dim ObjConfArchivo As New MxCL_ConfXML(FileConf)
        Id_RegistroEvento = 0
        Me.ProcesoActivo = "AC"

        ' When TA is 0 and RegAsig is "NO" in any letter case, only agregar_Registro is written
        ' and "D2" is shown without printing. Any other RegAsig value records a marking with no
        ' shift.
        If TA = 0 Then
            'Caso Asignacion Manual Turnos
            If UCase(Me.RegAsig) = "NO" Then
                objEvento.Fecha_Server = MxFc_Generales.FechaHoraReal
                objEvento.FechaHoraServer = FechaHoraServer

                objEvento.agregar_Registro(0, _
                                           ObjEmpleado.IdPersonal, _
                                           ObjEmpleado.idEmpresa, _
                                           ObjEmpleado.idSucursal, _
                                           ObjConfArchivo.IDCliente, _
                                           FechaHora, _
                                           ObjConfXML.IDPunto, "", 0)
                ' The id is read right after the insert on the same connection. The MX21 row goes
                ' up with the periodic sync: the upload queue takes MX13 ids only.
                Id_RegistroEvento = Identity(cnbase, Nothing)
                ' The id is reset so it cannot carry over into the next clock-in.
                Id_RegistroEvento = 0
                Call Retorna_MSG("D2") 'Indica que no esta asignado el Punto

                Call Fin_Marcacion()
            Else

                ' Records a marking for a person without a shift: the labels are filled, and the
                ' event row is inserted with no assignment ids and FechasHoras in all eight
                ' marking positions.
                VarEstado = "EE2"

                lblTurno.Text = "Usted no tiene Turno Asignado"
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = FechaHora

                ' Opened before the Try, so the Finally only has to close a connection that
                ' actually opened.
                Dim conn As New System.Data.OleDb.OleDbConnection()
                conn.ConnectionString = strCon
                conn.Open()
                Try
                Dim ObjRegEventos As New MxCl_RegEventos(conn)
                ObjRegEventos.agregar_RegEventos( _
                    Id_RegistroEvento, _
                    ObjEmpleado.IdCliente, _
                    Nothing, _
                    ObjEmpleado.idSucursal, _
                    ObjEmpleado.idEmpresa, _
                    Nothing, _
                    ObjEmpleado.IdPersonal, _
                    FechasHoras, _
                    FechasHoras, _
                    FechasHoras, _
                    FechasHoras, _
                    FechasHoras, _
                    FechasHoras, _
                    FechasHoras, _
                    FechasHoras, _
                    Nothing, _
                    Nothing, _
                    Nothing, _
                    Nothing, _
                    0, _
                    0, _
                    0, _
                    0, _
                    1, _
                    "", _
                    -1, _
                    "", _
                    ObjConfXML.IDPunto, Nothing, 0, 1)


                ' The id must be read while conn is still open, ahead of the Finally that closes
                ' it, and it is queued right away.
                Id_RegistroEvento = Identity(conn, Nothing)
                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                Finally
                    conn.Close()
                End Try

                ' Cleared after queuing, then "EE2" is shown and printed.
                Id_RegistroEvento = 0
                Call Retorna_MSG("EE2") 'Indica que no esta asignado el Punto
                Call Imprimir(MSG_Impresora("EE2"), CStr(FechasHoras))

                Call Fin_Marcacion()

            End If
        Else
            ' Passing False puts up the "E" message panel. The "EE2" message set at the end
            ' replaces it.
            Call Desabilita_Habilita_Todo(False)
            lblTurno.Text = "Tiene Asignado " & objturno.Nombre
            lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
            lblHora.Text = FechaHora
            ' Writes through the caller's cnbase connection, which is neither opened nor closed
            ' here.
            Dim ObjRegEventos As New MxCl_RegEventos(cnbase)
            ObjRegEventos.Fecha_Server = MxFc_Generales.FechaHoraReal
            ObjRegEventos.FechaHoraServer = FechaHoraServer


            Dim _FH1, _FH2, _FH3, _FH4
            If objAsigna.mx10_FH1 = Nothing Then
                _FH1 = Nothing
            Else
                _FH1 = CDate(objAsigna.mx10_FH1)
            End If

            If objAsigna.mx10_FH2 = Nothing Then
                _FH2 = Nothing
            Else
                _FH2 = CDate(objAsigna.mx10_FH2)
            End If

            If objAsigna.mx10_FH3 = Nothing Then
                _FH3 = Nothing
            Else
                _FH3 = CDate(objAsigna.mx10_FH3)
            End If

            If objAsigna.mx10_FH4 = Nothing Then
                _FH4 = Nothing
            Else
                _FH4 = CDate(objAsigna.mx10_FH4)
            End If

            ' Unlike the button handlers, this passes objAsigna's client and person ids directly
            ' with no fallback, uses the FechaHora argument rather than FechasHoras, and sets 1 as
            ' the last argument.
            ObjRegEventos.agregar_RegEventos( _
                0, _
                objAsigna.MX00_IDCLIENTE, _
                objAsigna.MX04_ID, _
                ObjEmpleado.idSucursal, _
                ObjEmpleado.idEmpresa, _
                objAsigna.mx10_ID, _
                objAsigna.MX01_Id, _
                FechaHora, _
                FechaHora, _
                FechaHora, _
                FechaHora, _
                FechaHora, _
                FechaHora, _
                FechaHora, _
                FechaHora, _
                _FH1, _
                _FH2, _
                _FH3, _
                _FH4, _
                0, _
                0, _
                0, _
                0, _
                1, _
                "", _
                -1, _
                "", _
                ObjConfXML.IDPunto, Nothing, 0, 1)


            ' Read on cnbase right after the insert, then queued for sync and cleared, so nothing
            ' carries over into the exit button's "AC" check.
            Id_RegistroEvento = Identity(cnbase, Nothing)
            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

            Id_RegistroEvento = 0
            Call Retorna_MSG("EE2") 'Indica que esta asignado el Punto
            Call Imprimir(MSG_Impresora("EE2"), CStr(FechasHoras))
            Call Fin_Marcacion()
        End If

    End Sub

#End Region

End Class
