' Records attendance marks from a time-clock screen. It handles the break-entry and exit buttons,
' a shutdown icon, switching between the button and message panels, and the automatic presence
' mark through AlgPresencia. The handlers share form state: objAsigna, objPersonal, ProcesoActivo,
' Id_RegistroEvento and FechasHoras. ProcesoActivo selects the "AC" path, which passes record id
' 0, or the "AI" path, which passes the current Id_RegistroEvento and queues it through
' objSinUnico. Every mark writes through MxCl_RegEventos on its own OleDb connection, then shows a
' message, prints a receipt and calls Fin_Marcacion.
Option Explicit On

Imports System.Data.OleDb
Imports MxSincronizacion
Imports MxStdBioSign
Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the break-entry mark, placing FechasHoras in the 10th and 14th date arguments of
    ''' agregar_RegEventos. The exit handler uses the 11th and 15th instead.
    ''' </summary>
    Private Sub BtnEntColacion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEntColacion.Click

        Dim objLeerConfXML As New MxCL_ConfXML(FileConf)
        ' The connection is opened before the Try, so an exception from Open leaves the handler
        ' before the timer is stopped or the panels change.
        Dim cnbase As New OleDbConnection
        cnbase.ConnectionString = strCon
        cnbase.Open()

        Dim Objeventos As New MxCl_RegEventos(cnbase)
        Dim swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT As Object

        ' Stops the action timer and shows the message panel before the database write, so the
        ' buttons are hidden while the mark is stored.
        ApagaTimerAccion()
        swicth_Paneles(Panel_Activo.Panel_Mensaje)
        Try

            ' Each of the four assignment times becomes Nothing when unset and a CDate value
            ' otherwise. These four Object values are the 16th to 19th arguments of
            ' agregar_RegEventos.
            If objAsigna.mx10_FH1 = Nothing Then
                swHrsColacI = Nothing
            Else
                swHrsColacI = CDate(objAsigna.mx10_FH1)
            End If

            If objAsigna.mx10_FH2 = Nothing Then
                swHrsColacT = Nothing
            Else
                swHrsColacT = CDate(objAsigna.mx10_FH2)
            End If

            If objAsigna.mx10_FH3 = Nothing Then
                swHrsExtraI = Nothing
            Else
                swHrsExtraI = CDate(objAsigna.mx10_FH3)
            End If

            If objAsigna.mx10_FH4 = Nothing Then
                swHrsExtraT = Nothing
            Else
                swHrsExtraT = CDate(objAsigna.mx10_FH4)
            End If

            ' The server dates are set on the writer before agregar_RegEventos is called.
            Objeventos.Fecha_Server = FechasHoras
            Objeventos.FechaHoraServer = FechaHoraServer

            Select Case ProcesoActivo
                Case "AC"
                    ' The record id is 0. The client falls back to IDCLIENTE from the
                    ' configuration when the assignment's client is 0, and the person falls back
                    ' to objPersonal.IdPersonal when MX01_Id is 0. IIf evaluates both branches, so
                    ' the configuration value is read on every call.
                    Objeventos.agregar_RegEventos(0, CDbl(IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE)), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, CDbl(IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id)), Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Nothing, swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0)
                    Id_PersonaMarca = IdPersona
                    objLeerConfXML.EscribirLog(DirLog, "-", 1)
                    objLeerConfXML.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    objLeerConfXML.EscribirLog(DirLog, "Marcacion de Entrada Colacion: " & FechasHoras.ToString, 1)

                Case "AI"
                    ' The "AI" path passes the current Id_RegistroEvento with client, branch,
                    ' company and person as 0, then queues that id for synchronisation. The "AC"
                    ' path queues nothing.
                    Objeventos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, Nothing, swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT, 0, 0, 0, 0, -1, "", -1, "", 0, Nothing, 0, 0)
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                    Id_PersonaMarca = IdPersona
                    objLeerConfXML.EscribirLog(DirLog, "-", 1)
                    objLeerConfXML.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                    objLeerConfXML.EscribirLog(DirLog, "Marcacion de Entrada Colacion: " & FechasHoras.ToString, 1)
            End Select

            Objeventos = Nothing
            ' The message and the printed receipt are both keyed "EC" and are reached only when no
            ' exception was raised above.
            Retorna_MSG("EC")
            Imprimir(MSG_Impresora("EC"), FechasHoras)
            cnbase.Close()

        Catch exc As Exception
            ' Any exception shows the "CL" message and skips the receipt. The connection is closed
            ' on both the success and the failure path.
            Retorna_MSG("CL")
            cnbase.Close()
        End Try

        ' This closing sequence runs whether or not the write failed, which leaves the display
        ' re-enabled and Control_Activacion False in every case.
        Fin_Marcacion()
        If FlagMarcaRut = True Then
            Deshabilita_ModoClave()
        End If

        Id_PersonaMarca = IdPersona
        objLeerConfXML = Nothing
        Control_Activacion = False
        control_ActivacionDisplay(True)
    End Sub

    ''' <summary>
    ''' Writes the exit mark, placing FechasHoras in the 11th and 15th date arguments. es_completo
    ''' decides whether the stored record is passed to MxFc_Calculos.calculos_Registros.
    ''' </summary>
    Private Sub BtnSalida_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSalida.Click
        Dim objLeerConfXML As New MxCL_ConfXML(FileConf)
        Dim cnbase As New OleDbConnection
        cnbase.ConnectionString = strCon
        cnbase.Open()

        Dim Objeventos As New MxCl_RegEventos(cnbase)
        Dim swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT As Object

        ApagaTimerAccion()
        swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Try

            If objAsigna.mx10_FH1 = Nothing Then
                swHrsColacI = Nothing
            Else
                swHrsColacI = CDate(objAsigna.mx10_FH1)
            End If

            If objAsigna.mx10_FH2 = Nothing Then
                swHrsColacT = Nothing
            Else
                swHrsColacT = CDate(objAsigna.mx10_FH2)
            End If

            If objAsigna.mx10_FH3 = Nothing Then
                swHrsExtraI = Nothing
            Else
                swHrsExtraI = CDate(objAsigna.mx10_FH3)
            End If

            If objAsigna.mx10_FH4 = Nothing Then
                swHrsExtraT = Nothing
            Else
                swHrsExtraT = CDate(objAsigna.mx10_FH4)
            End If

            Objeventos.Fecha_Server = FechasHoras
            Objeventos.FechaHoraServer = FechaHoraServer

            Select Case ProcesoActivo
                Case "AC"
                    ' AndAlso skips the es_completo query when Id_RegistroEvento is 0. When the
                    ' query runs and the record is complete, Id_RegistroEvento takes the id that
                    ' Identity returns on this same connection, and calculations run on that id.
                    If Id_RegistroEvento <> 0 AndAlso es_completo(Id_RegistroEvento, cnbase) Then
                        Objeventos.agregar_RegEventos(0, CDbl(IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE)), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, CDbl(IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id)), Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT, 0, 0, 0, 0, 0, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0)
                        Id_RegistroEvento = Identity(cnbase, Nothing)
                        MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, cnbase)
                        Id_PersonaMarca = IdPersona
                        objLeerConfXML.EscribirLog(DirLog, "-", 1)
                        objLeerConfXML.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        objLeerConfXML.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)

                    Else
                        ' This write is the same as the one above, but Id_RegistroEvento is left
                        ' unchanged and no calculation runs.
                        Objeventos.agregar_RegEventos(0, CDbl(IIf(objAsigna.MX00_IDCLIENTE = 0, ObjConfXML.ExtraerValoresXML(FileConf, "IDCLIENTE"), objAsigna.MX00_IDCLIENTE)), objAsigna.MX04_ID, objPersonal.idSucursal, objPersonal.idEmpresa, objAsigna.mx10_ID, CDbl(IIf(objAsigna.MX01_Id = 0, objPersonal.IdPersonal, objAsigna.MX01_Id)), Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT, 0, 0, 0, 0, 0, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0)

                        Id_PersonaMarca = IdPersona
                        objLeerConfXML.EscribirLog(DirLog, "-", 1)
                        objLeerConfXML.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        objLeerConfXML.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)
                    End If
                Case "AI"
                    ' This branch updates the current record. The 24th argument is 1 when the
                    ' record is complete and 0 otherwise, and calculations run only in the
                    ' complete case.
                    If es_completo(Id_RegistroEvento, cnbase) Then
                        Objeventos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT, 0, 0, 0, 0, 1, "", -1, "", 0, Nothing, 0, 0)
                        MxFc_Calculos.calculos_Registros(Id_RegistroEvento, objPersonal.idEmpresa, objPersonal.IdPersonal, cnbase)
                        Id_PersonaMarca = IdPersona
                        objLeerConfXML.EscribirLog(DirLog, "-", 1)
                        objLeerConfXML.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        objLeerConfXML.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)
                    Else
                        Objeventos.agregar_RegEventos(Id_RegistroEvento, 0, objAsigna.MX04_ID, 0, 0, objAsigna.mx10_ID, 0, Nothing, Nothing, Nothing, FechasHoras, Nothing, Nothing, Nothing, FechasHoras, swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT, 0, 0, 0, 0, 0, "", -1, "", 0, Nothing, 0, 0)
                        Id_PersonaMarca = IdPersona
                        objLeerConfXML.EscribirLog(DirLog, "-", 1)
                        objLeerConfXML.EscribirLog(DirLog, "ID Persona : " & objPersonal.IdPersonal, 1)
                        objLeerConfXML.EscribirLog(DirLog, "Marcacion de Salida : " & FechasHoras.ToString, 1)
                    End If
                    ' The record is queued after either branch, so every "AI" exit reaches
                    ' synchronisation.
                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
            End Select

            Objeventos = Nothing

            ' The "S" message and receipt follow a write that raised no exception. The Catch below
            ' shows "CL" instead.
            Retorna_MSG("S")
            Imprimir(MSG_Impresora("S"), FechasHoras)
            cnbase.Close()

        Catch exc As Exception
            Retorna_MSG("CL")
            cnbase.Close()
        End Try

        Fin_Marcacion()
        If FlagMarcaRut = True Then
            Deshabilita_ModoClave()
        End If

        Id_PersonaMarca = IdPersona
        objLeerConfXML = Nothing
        Control_Activacion = False
        control_ActivacionDisplay(True)
    End Sub

    ''' <summary>
    ''' Leaves key-entry mode when FlagMarcaRut is set and stops the action timer before Apagate
    ''' runs.
    ''' </summary>
    Private Sub ptbApagate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ptbApagate.Click
        If FlagMarcaRut = True Then
            Deshabilita_ModoClave()
        End If
        ApagaTimerAccion()

        Apagate()
    End Sub

    ''' <summary>
    ''' When Tipo is False, shows the "E" message on the message panel. When Tipo is True, restores
    ''' the button panel and restarts tmrIngreso.
    ''' </summary>
    Private Sub Desabilita_Habilita_Todo(ByVal Tipo As Boolean)
        If Tipo = False Then
            Retorna_MSG("E")
            swicth_Paneles(Panel_Activo.Panel_Mensaje)

        Else
            swicth_Paneles(Panel_Activo.Panel_Botones)
            tmrIngreso.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Leaves only the entry and exit buttons enabled, with both break buttons disabled, and
    ''' returns to the button panel with tmrIngreso running.
    ''' </summary>
    Private Sub DesabilitaColacion()
        Me.BtnSalColacion.Enabled = False
        Me.BtnEntColacion.Enabled = False
        Me.BtnSalida.Enabled = True
        Me.btnEntrada.Enabled = True
        swicth_Paneles(Panel_Activo.Panel_Botones)
        tmrIngreso.Enabled = True
    End Sub

    ''' <summary>
    ''' Both cases clear LblMensaje. The message panel is moved to the button panel's location, so
    ''' the two panels swap in the same spot. No return value is assigned, so the function returns
    ''' Nothing and is called only for its effect on the panels.
    ''' </summary>
    Public Function swicth_Paneles(ByVal Panel As Panel_Activo) As Object
        Select Case Panel
            Case Panel_Activo.Panel_Botones
                LblMensaje.Text = ""
                Me.PnlBtn.Visible = True
                Me.pnlMsg.Visible = False

            Case Panel_Activo.Panel_Mensaje
                LblMensaje.Text = ""
                Me.pnlMsg.Visible = True
                Me.pnlMsg.Location = Me.PnlBtn.Location
                Me.PnlBtn.Visible = False
        End Select
    End Function


    ''' <summary>
    ''' Reads the MX13_REG_EVENTO row with the given MX13_ID and reports whether its required time
    ''' columns are filled. The columns that count depend on whether the row has a shift assignment
    ''' in MX10_ASIGTURNO.
    ''' </summary>
    Private Function es_completo(ByVal Id_Registro As Long, ByRef objConeccion As OleDbConnection) As Boolean
        Dim ODBA_AsignaTurnos As OleDbDataAdapter
        Dim DTB_AsignaTurnos As New DataTable

        ' The default of True is also the result when no row matches the id.
        es_completo = True
        Dim sqlA As String = "Select * From MX13_REG_EVENTO  Where MX13_ID=? "

        ODBA_AsignaTurnos = New OleDbDataAdapter(sqlA, objConeccion)
        ' OleDb binds the "?" placeholder by position, so this single parameter fills it whatever
        ' its name.
        ODBA_AsignaTurnos.SelectCommand.Parameters.Add("MX13_ID", Id_Registro)
        ' AddWithKey loads the key information of MX13_REG_EVENTO along with the row.
        ODBA_AsignaTurnos.MissingSchemaAction = MissingSchemaAction.AddWithKey
        ODBA_AsignaTurnos.Fill(DTB_AsignaTurnos)
        ODBA_AsignaTurnos.Dispose()
        ODBA_AsignaTurnos = Nothing

        If DTB_AsignaTurnos.Rows.Count > 0 Then
            If Not IsDBNull(DTB_AsignaTurnos.Rows(0)("MX10_ASIGTURNO")) Then
                ' When both shift times FH2_TURNO and FH3_TURNO exist, each of FH3, FH2 and FH1
                ' needs either its plain value or its _REAL value, checked in that order. For
                ' example, a row with FH1 and FH2_REAL set but both FH3 columns null returns
                ' False.
                If Not IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH3_TURNO")) And Not IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH2_TURNO")) Then
                    If IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH3")) And IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH3_REAL")) Then
                        es_completo = False
                    ElseIf IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH2")) And IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH2_REAL")) Then
                        es_completo = False

                    ElseIf IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH1")) And IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH1_REAL")) Then
                        es_completo = False
                    End If

                Else
                    ' With an assignment but without both shift times, only FH1 or FH1_REAL is
                    ' required.
                    If IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH1")) And IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH1_REAL")) Then
                        es_completo = False
                    End If
                End If

            Else
                ' Without an assignment only the plain columns count. FH1 is required, and FH2 and
                ' FH3 must be both set or both null.
                If IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH1")) Then
                    es_completo = False
                Else
                    ' Example: FH1 and FH2 set with FH3 null gives False. FH1 alone, or FH1 with
                    ' FH2 and FH3, gives True.
                    If Not IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH2")) And IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH3")) Then
                        es_completo = False
                    ElseIf IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH2")) And Not IsDBNull(DTB_AsignaTurnos.Rows(0)("MX13_FH3")) Then
                        es_completo = False
                    Else
                        es_completo = True
                    End If
                End If
            End If

        End If
        DTB_AsignaTurnos = Nothing
    End Function

    ''' <summary>
    ''' Returns the minutes from FechaCadena2 to FechaCadena1, or 0 when either string is blank
    ''' after trimming. Trim is called on both strings, so neither may be Nothing.
    ''' </summary>
    Private Function date_diferencia(ByVal FechaCadena1 As String, ByVal FechaCadena2 As String) As Long

        date_diferencia = 0.0 'inicializar valor retornado
        If (Not FechaCadena1.Trim() = "") And (Not FechaCadena2.Trim() = "") Then
            If (Not FechaCadena1.Trim() = "") And FechaCadena2.Trim() = "" Then
            ElseIf (Not FechaCadena2.Trim() = "") And FechaCadena1.Trim() = "" Then
            Else
                ' The arguments are passed in reverse order. For example, "08:00" as FechaCadena2
                ' and "09:30" as FechaCadena1 gives 90, and swapping them gives -90.
                date_diferencia = DateDiff(DateInterval.Minute, CDate(FechaCadena2), CDate(FechaCadena1))
            End If
        End If
    End Function

    ''' <summary>
    ''' Handles an automatic presence mark. It starts a fresh "AC" process and branches on TA: 0
    ''' without an assignment, nonzero with one.
    ''' </summary>
    Private Sub AlgPresencia(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDbConnection)

        Dim objLeerConfXML As New MxCL_ConfXML(FileConf)

        ' Id_RegistroEvento is reset and ProcesoActivo is forced to "AC", so a later break or exit
        ' button press starts from this state.
        Id_RegistroEvento = 0
        ProcesoActivo = "AC"

        If TA = 0 Then
            ' With RegAsig set to "NO" in any letter case, the mark is stored through objEvento
            ' (MX21 rows go up with the periodic sync) and answered with "D2". No receipt is printed on this path.
            If UCase(RegAsig) = "NO" Then
                objEvento.Fecha_Server = FechaHoraReal()
                objEvento.FechaHoraServer = FechaHoraServer
                ' The raw FechaHora is stored as a string together with the configured client and
                ' point.
                objEvento.agregar_Registro(0, ObjEmpleado.IdPersonal, ObjEmpleado.idEmpresa, ObjEmpleado.idSucursal, objLeerConfXML.IDCliente, CStr(FechaHora), ObjConfXML.IDPunto, "", 0)
                Id_RegistroEvento = Identity(cnbase, Nothing)
                Id_RegistroEvento = 0
                Retorna_MSG("D2")
                Fin_Marcacion()
            Else
                ' With no assignment and registration enabled, an "EE2" record is written on a
                ' separate connection, with FechasHoras in all eight date slots and no break
                ' times.
                VarEstado = "EE2"

                Me.lblTurno.Text = "Usted no tiene Turno Asignado"
                Me.lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                Me.lblHora.Text = CStr(FechaHora)

                ' This connection is separate from the cnbase passed in, and the Finally closes it
                ' even when the write or the queueing raises.
                Dim cnbasex As New OleDbConnection
                cnbasex.ConnectionString = strCon
                cnbasex.Open()
                Try

                Dim Objeventos As New MxCl_RegEventos(cnbasex)
                Objeventos.agregar_RegEventos(Id_RegistroEvento, ObjEmpleado.IdCliente, 0, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, 0, ObjEmpleado.IdPersonal, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, FechasHoras, Nothing, Nothing, Nothing, Nothing, 0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 1)

                ' Identity is read on the same connection that just wrote the record, before that
                ' connection is closed.
                Id_RegistroEvento = Identity(cnbasex, Nothing)

                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                Finally
                cnbasex.Close()
                End Try

                ' Clearing the id after queueing means the buttons do not continue from this
                ' record.
                Id_RegistroEvento = 0

                Retorna_MSG("EE2")
                Imprimir(MSG_Impresora("EE2"), FechasHoras)
                Fin_Marcacion()
            End If
        Else

            ' Shows the "E" message panel and then overwrites the labels with the assigned shift's
            ' name, the employee and the mark time.
            Desabilita_Habilita_Todo(False)
            Me.lblTurno.Text = "Tiene Asignado " & objturno.Nombre
            Me.lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
            Me.lblHora.Text = CStr(FechaHora)


            Dim Objeventos As New MxCl_RegEventos(cnbase)
            Objeventos.Fecha_Server = FechaHoraReal()
            Objeventos.FechaHoraServer = FechaHoraServer

            Dim swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT As Object

            If objAsigna.mx10_FH1 = Nothing Then
                swHrsColacI = Nothing
            Else
                swHrsColacI = CDate(objAsigna.mx10_FH1)
            End If

            If objAsigna.mx10_FH2 = Nothing Then
                swHrsColacT = Nothing
            Else
                swHrsColacT = CDate(objAsigna.mx10_FH2)
            End If

            If objAsigna.mx10_FH3 = Nothing Then
                swHrsExtraI = Nothing
            Else
                swHrsExtraI = CDate(objAsigna.mx10_FH3)
            End If

            If objAsigna.mx10_FH4 = Nothing Then
                swHrsExtraT = Nothing
            Else
                swHrsExtraT = CDate(objAsigna.mx10_FH4)
            End If

            ' All eight date slots receive the FechaHora argument. Client and person come straight
            ' from objAsigna, without the fallbacks used by the button handlers. The final
            ' argument is 1, as on the no-assignment path.
            Objeventos.agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, FechaHora, swHrsColacI, swHrsColacT, swHrsExtraI, swHrsExtraT, 0, 0, 0, 0, 1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 1)

            Id_RegistroEvento = Identity(cnbase, Nothing)
            ' The new id is queued on the caller's connection, and the caller still owns that
            ' connection.
            objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

            Id_RegistroEvento = 0
            Retorna_MSG("EE2")
            ' The receipt prints FechasHoras, while the stored record used the FechaHora argument.
            Imprimir(MSG_Impresora("EE2"), FechasHoras)
            Fin_Marcacion()

        End If

    End Sub


End Class
