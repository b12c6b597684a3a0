' Records an automatic ("AC") entry mark for an employee, or shows a button panel when the mark
' cannot be completed automatically. When TA is zero, RegAsig decides the path: "NO" inserts a
' plain event through objEvento and closes the mark, and any other value offers a single "E"
' button. Otherwise the mark time is checked against a tolerance window around the first scheduled
' time. Inside the window, a full event row with all four scheduled times is inserted, its
' identity is queued for upload, and a ticket is printed. Outside the window, buttons are offered
' instead. Only completed marks set Salvavidas, which triggers the activation reset at the end.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb


Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region


#Region "Variables"

#End Region
    Private Sub AlgCompletos(ByVal ObjEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDb.OleDbConnection)
        Dim coll As Collection
        Dim TolAnt, TolDes As Date
        Dim objregistro As MxCl_RegEventos
        Dim dato1, dato2, dato3, dato4 As Object
        Dim Salvavidas As Boolean = False
        Dim objConfX As New MxStdBioSign.MxCL_ConfXML(FileConf)
        ProcesoActivo = "AC"

        If TA = 0 Then
            If UCase(RegAsig) = "NO" Then
                objEvento.Fecha_Server = FechaHoraReal()
                objEvento.FechaHoraServer = FechaHoraServer

                objEvento.agregar_Registro(0, ObjEmpleado.IdPersonal, ObjEmpleado.idEmpresa, ObjEmpleado.idSucursal, objConfX.IDCliente, FechaHora, ObjConfXML.IDPunto, "", 0)
                ' The id is read from cnbase right after the insert. The MX21 row goes up with the
                ' periodic sync: the upload queue takes MX13 ids only.
                Id_RegistroEvento = Identity(cnbase)

                Retorna_MSG("D2")
                Fin_Marcacion()
                Salvavidas = True
                objConfX.EscribirLog(DirLog, "-", 1)
                objConfX.EscribirLog(DirLog, "ID Persona : " & ObjEmpleado.IdPersonal, 1)
                objConfX.EscribirLog(DirLog, "AC de Marcacion de Entrada : " & FechaHora.ToString, 1)
            Else
                ' VarEstado is set before the button panel is shown, so a later button press can
                ' tell which state raised it.
                VarEstado = "E2"
                lblTurno.Text = "Usted no tiene Turno Asignado"
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = FechaHora
                LblMensaje.Text = ""
                swicth_Paneles(Panel_Activo.Panel_Botones)

                coll = New Collection
                coll.Add("E")
                Botonera(coll)
                coll = Nothing
                IniciaTimerAccion()
            End If
        Else
            ' Window is FH1 plus or minus P5 minutes, with inclusive bounds. For example, FH1
            ' 08:00 and P5 10 give 07:50 to 08:10: a mark at 08:10 completes automatically, but
            ' one at 08:11 gets the button panel.
            TolDes = objAsigna.mx10_FH1
            TolAnt = objAsigna.mx10_FH1
            TolAnt = TolAnt.AddMinutes(-objpara.P5)
            TolDes = TolDes.AddMinutes(objpara.P5)

            If TolAnt <= FechaHora And TolDes >= FechaHora Then

                Desabilita_Habilita_Todo(False)
                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = FechaHora

                objregistro = New MxCl_RegEventos(cnbase)
                objregistro.Fecha_Server = FechaHoraReal()
                objregistro.FechaHoraServer = FechaHoraServer

                ' Each scheduled time goes in as Nothing when empty, otherwise it is converted
                ' with CDate. FH1 is tested against Nothing, while FH2 to FH4 are tested against
                ' vbNullString.
                If objAsigna.mx10_FH1 = Nothing Then
                    dato1 = Nothing
                Else
                    dato1 = CDate(objAsigna.mx10_FH1)
                End If

                If objAsigna.mx10_FH2 = vbNullString Then
                    dato2 = Nothing
                Else
                    dato2 = CDate(objAsigna.mx10_FH2)
                End If

                If objAsigna.mx10_FH3 = vbNullString Then
                    dato3 = Nothing
                Else
                    dato3 = CDate(objAsigna.mx10_FH3)
                End If

                If objAsigna.mx10_FH4 = vbNullString Then
                    dato4 = Nothing
                Else
                    dato4 = CDate(objAsigna.mx10_FH4)
                End If

                objregistro.agregar_RegEventos(0, objAsigna.MX00_IDCLIENTE, _
                    objAsigna.MX04_ID, ObjEmpleado.idSucursal, ObjEmpleado.idEmpresa, _
                    objAsigna.mx10_ID, objAsigna.MX01_Id, _
                    FechaHora, Nothing, Nothing, Nothing, FechaHora, Nothing, Nothing, Nothing, _
                    dato1, dato2, dato3, dato4, 0, 0, 0, 0, -1, "", -1, "", ObjConfXML.IDPunto, Nothing, 0, 0)

                ' Identity is read on the same connection immediately after the insert, so it
                ' returns this row's id before any other write on cnbase.
                Id_RegistroEvento = Identity(cnbase)

                ' Unlike the TA = 0 path, this MX13 row's id is pushed onto the upload queue right
                ' away.
                objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                Retorna_MSG("H2")

                Imprimir(MSG_Impresora("H2"), FechasHoras)

                Fin_Marcacion()
                Salvavidas = True
                objConfX.EscribirLog(DirLog, "-", 1)
                objConfX.EscribirLog(DirLog, "ID Persona : " & ObjEmpleado.IdPersonal, 1)
                objConfX.EscribirLog(DirLog, "AC de Marcacion de Entrada : " & FechaHora.ToString, 1)
                objregistro = Nothing
            Else
                coll = New Collection
                VarEstado = "J2"
                lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                lblPersona.Text = ObjEmpleado.Nombre & " " & ObjEmpleado.APaterno & " " & ObjEmpleado.AMaterno
                lblHora.Text = FechaHora

                ' Two buttons are offered when FH2 and FH3 are both empty, and four otherwise.
                If objAsigna.mx10_FH2 = "" And objAsigna.mx10_FH3 = "" Then
                    coll.Add("E")
                    coll.Add("S")
                Else
                    coll.Add("E")
                    coll.Add("EC")
                    coll.Add("SC")
                    coll.Add("S")
                End If

                Botonera(coll)
                coll = Nothing
                ' The action timer is started only after the buttons are in place, as in the
                ' no-shift branch.
                IniciaTimerAccion()
            End If
        End If

        ' Both button branches leave Salvavidas False, so activation stays unchanged while the
        ' user still has to choose.
        If Salvavidas = True Then
            Control_Activacion = False
            control_ActivacionDisplay(True)
        End If
        objConfX = Nothing
    End Sub



End Class
