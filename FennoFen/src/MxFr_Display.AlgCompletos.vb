' Handles a completed punch for one employee and either records it at once or hands the choice of
' punch type to the user. Without an assigned shift (TA zero), the RegAsig setting decides: "NO"
' stores a plain record and ends the punch, while any other value shows the button panel with
' entry only. With a shift, a punch within P5 minutes of the shift's first time is stored as an
' entry, printed and queued for upload. Otherwise the buttons that fit the shift's time slots are
' offered and the action timer starts. Only the recording paths set EsMayor, which afterwards
' clears Control_Activacion and reactivates the display.
Imports FennoFen.Mx_Def_Generales
Imports FennoFen.MxFc_Generales
Imports FennoFen.MxCl_RegEventos
Imports MxStdBioSign
Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' cnbase is used for both the inserts and the identity read that follows each insert, so both
    ''' run on the same connection.
    ''' </summary>
    Private Sub AlgCompletos(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDb.OleDbConnection)
        Dim EsMayor As Boolean
        Dim ValTA As Double = 0
        EsMayor = False
        Dim XMLMx As New MxStdBioSign.MxCL_ConfXML(FileConf)

        ' ProcesoActivo is set before branching, so it reads "AC" on the recording paths and on
        ' the button paths alike.
        ProcesoActivo = "AC"

        Dim buttonEnabledStates As Collection

        If TA = 0 Then

            ' UCase makes the check case-insensitive, so "no" and "No" also take the direct-record
            ' path.
            If UCase(RegAsig) = "NO" Then

                Me.objEvento.Fecha_Server = FechaHoraReal()
                Me.objEvento.FechaHoraServer = FechaHoraServer

                Me.objEvento.agregar_Registro(CLng(0), CLng(ObjEmpleado.IdPersonal), CLng(ObjEmpleado.idEmpresa), CLng(ObjEmpleado.idSucursal), XMLMx.IDCliente, CStr(FechaHora), ObjConfXML.IDPunto, "", CLng(0))
                ' Identity is read right after the insert. The MX21 row goes up with the periodic
                ' sync: the upload queue takes MX13 ids only.
                Me.Id_RegistroEvento = CLng(Mx_Def_Generales.Identity(cnbase, Nothing))

                Me.Retorna_MSG("D2")
                Me.Fin_Marcacion()
                EsMayor = True

                XMLMx.EscribirLog(DirLog, "-", 1)
                XMLMx.EscribirLog(DirLog, "ID Persona : " & (ObjEmpleado.IdPersonal), 1)
                XMLMx.EscribirLog(DirLog, "AC de Marcacion de Entrada : " & (FechaHora.ToString), 1)

            Else
                ' E2 marks the no-shift state, and only the entry button is enabled for it.
                VarEstado = "E2"

                lblTurno.Text = "Usted no tiene Turno Asignado"
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = FechaHora
                LblMensaje.Text = ""

                Me.swicth_Paneles(MxFr_Display.Panel_Activo.Panel_Botones)
                buttonEnabledStates = New Collection
                buttonEnabledStates.Add("E")
                Me.Botonera(buttonEnabledStates)
                buttonEnabledStates = Nothing

                ' The punch is left pending the user's choice, and EsMayor stays False, so the
                ' display reactivation at the end is skipped.
                Me.IniciaTimerAccion()

            End If

        Else
            Dim varFE As Date
            Dim varFS As Date
            varFS = objAsigna.mx10_FH1
            varFE = objAsigna.mx10_FH1
            ' The window is centred on the first shift time: with FH1 at 08:00 and P5 at 10, it
            ' runs from 07:50 to 08:10.
            varFS = varFS.AddMinutes(-CDbl(objpara.P5))
            varFE = varFE.AddMinutes(CDbl(objpara.P5))
            ' Both bounds are inclusive, so a punch at exactly 08:10 in the example is still
            ' recorded directly, while 08:11 goes to the buttons.
            If varFS <= FechaHora And varFE >= FechaHora Then
                Desabilita_Habilita_Todo(False)
                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = FechaHora
                ' A new local event object on cnbase is used here, shadowing Me.objEvento, which
                ' serves the no-shift branch.
                Dim objEvento As New MxCl_RegEventos(cnbase)

                objEvento.Fecha_Server = MxFc_Generales.FechaHoraReal
                objEvento.FechaHoraServer = Mx_Def_Generales.FechaHoraServer
                Dim Horas1 As Object
                Dim Horas2 As Object
                Dim Horas3 As Object
                Dim Horas4 As Object
                ' Empty shift times are passed on as Nothing, and set ones are converted with
                ' CDate before the insert.
                If objAsigna.mx10_FH1 = Nothing Then
                    Horas1 = Nothing
                Else
                    Horas1 = CDate(objAsigna.mx10_FH1)
                End If
                If objAsigna.mx10_FH2 = Nothing Then
                    Horas2 = Nothing
                Else
                    Horas2 = CDate(objAsigna.mx10_FH2)
                End If
                If objAsigna.mx10_FH3 = Nothing Then
                    Horas3 = Nothing
                Else
                    Horas3 = CDate(objAsigna.mx10_FH3)
                End If
                If objAsigna.mx10_FH4 = Nothing Then
                    Horas4 = Nothing
                Else
                    Horas4 = CDate(objAsigna.mx10_FH4)
                End If

                ' FechaHora fills two of the time positions, while the other time slots are
                ' Nothing and the counters are zero or -1.
                objEvento.agregar_RegEventos(CLng(0), objAsigna.MX00_IDCLIENTE, objAsigna.MX04_ID, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, objAsigna.mx10_ID, objAsigna.MX01_Id, CType(FechaHora, Object), Nothing, Nothing, Nothing, CType(FechaHora, Object), Nothing, Nothing, Nothing, Horas1, Horas2, Horas3, Horas4, CLng(0), CLng(0), CLng(0), CLng(0), CLng(-1), CType("", String), CLng(-1), CType("", String), ObjConfXML.IDPunto, Nothing, 0.0, CLng(0))
                Me.Id_RegistroEvento = CLng(Mx_Def_Generales.Identity(cnbase, Nothing))
                Mx_Def_Generales.objSinUnico.Agregar_RegaCola((Id_RegistroEvento))

                Me.Retorna_MSG("H2")
                ' The H2 text is sent to the printer in addition to being shown on the display.
                Me.Imprimir(Me.MSG_Impresora("H2"), CStr(FechasHoras))
                Me.Fin_Marcacion()
                EsMayor = True

                XMLMx.EscribirLog(DirLog, "-", 1)
                XMLMx.EscribirLog(DirLog, "ID Persona : " & (ObjEmpleado.IdPersonal), 1)
                XMLMx.EscribirLog(DirLog, "AC de Marcacion de Entrada : " & (FechaHora.ToString), 1)

                objEvento = Nothing
            Else
                buttonEnabledStates = New Collection

                VarEstado = "J2"

                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = FechaHora

                ' When the second and third shift times are both empty, only entry and exit are
                ' offered; otherwise the EC and SC buttons are enabled as well.
                If objAsigna.mx10_FH2 = "" And objAsigna.mx10_FH3 = "" Then
                    buttonEnabledStates.Add("E")
                    buttonEnabledStates.Add("S")
                Else
                    buttonEnabledStates.Add("E")
                    buttonEnabledStates.Add("EC")
                    buttonEnabledStates.Add("SC")
                    buttonEnabledStates.Add("S")
                End If

                Me.Botonera(buttonEnabledStates)

                buttonEnabledStates = Nothing
                Me.IniciaTimerAccion()
            End If

        End If
        ' EsMayor is True only after a record was stored in the D2 or H2 branch.
        If EsMayor Then
            Control_Activacion = False
            Me.control_ActivacionDisplay(True)
        End If
        XMLMx = Nothing
    End Sub

End Class
