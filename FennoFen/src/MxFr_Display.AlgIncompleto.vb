' Handles a new clock mark for an employee whose latest attendance record (row 0 of objUltReg) is
' still open. It first decides whether that record is stale. The threshold is 720 minutes after
' the last mark when no shift is assigned, and 360 minutes after the scheduled exit when one is. A
' stale record hands control to AlgCompletos. Otherwise it tries to attach a shift, then matches
' the mark against windows of ±P5 minutes around the shift's scheduled times. It checks exit
' first, then return from break, break start and entry. A match records the mark or a failed
' event. No match falls back to the manual button panel.
Imports System.Math
Imports System.Data.OleDb
Imports MxStdBioSign
Imports MxSincronizacion

Partial Public Class MxFr_Display
   Inherits System.Windows.Forms.Form

#Region "Algoritmo Esta Incompleto"

   ''' <summary>
   ''' Algoritmo Esta Incompleto 
   ''' </summary>
   ''' <param name="objEmpleado">Objeto de Datos Personales</param>
   ''' <param name="FechadeMarca">Fecha de Captura de la Marca</param>
   ''' <param name="cnbase">Recibe la conexcion a la base</param>
   ''' <remarks></remarks>
   Private Function AlgIncompleto(ByVal objEmpleado As MxCL_Personal, ByVal FechadeMarca As Date, ByRef cnbase As OleDbConnection, _
                                  ByRef objUltReg As DataTable, ByRef objRegistro As MxCl_RegEventos, Optional ByVal TAOP As Integer = 0)

      ' Configuration reader built from FileConf. Every log line in this method is written through
      ' it.
      Dim objconf As New MxCL_ConfXML(FileConf)
      Dim sHora, sHora2, Registro As String '      'Cadena del turno asignado 
      Dim HrTmp As Date 'Fecha tomada del registro BD
      Dim Hora1 As Double 'Hora1, Hora2 Validar rango de marcacion
      Dim Hora2 As Double 'Hora1, Hora2 Validar rango de marcacion
      ' Set only when a mark was stored with agregar_RegEventos. It later switches the display
      ' back through control_ActivacionDisplay.
      Dim boCompleto As Boolean ': Validar que ya encontro un turno completo.
      ' Becomes True only when Busca_Asiganacion_Turnos finds a shift and the shift is loaded into
      ' objAsigna.
      Dim boVerTurno As Boolean = False 'Validar que se creo un nuevo turno
      ' True when the open record is too old to keep completing, so the mark is handed to
      ' AlgCompletos instead.
      Dim boAR As Boolean = False
      ' True once the mark fell inside some scheduled window and was handled, either recorded or
      ' rejected. When it stays False, the button panel is shown so the user can choose the mark
      ' type by hand.
      Dim boMarcaReg As Boolean = False
      Dim AI_INT As Long
      Dim sMSG As String
      Dim sResp As String
      Dim LvObjRegEvn As MxCl_EvnFallido
      Dim lvParam As MxCl_Parametro
      Dim VarCmpTurno As Object

      ' Marks the shared form state as running this incomplete-record algorithm.
      ProcesoActivo = "AI"

      sHora = ""
      sHora2 = ""
      boCompleto = False
      boAR = False
      boMarcaReg = False

      ' Copies the mark time into the form-level FechasHoras. The later printing and server-date
      ' assignments read it from there, not from the parameter.
      FechasHoras = FechadeMarca

      ' Loads the per-person parameters. P5 is the tolerance in minutes used for every window
      ' below, so it must be read before any window check.
      lvParam = New MxCl_Parametro(cnbase)
      lvParam.VeParametros(objEmpleado.IdPersonal)

      UmbralEventos = lvParam.P5

      ' Row 0 of objUltReg is assumed to exist. Its mx13_id identifies the event record that every
      ' later agregar_RegEventos call completes.
      Id_RegistroEvento = objUltReg.Rows.Item(0).Item("mx13_id")

      ' A null shift assignment is stored as 0 in the form-level Id_AsigTurno.
      Id_AsigTurno = IIf(IsDBNull(objUltReg.Rows(0).Item("mx10_asigTurno")), 0, objUltReg.Rows.Item(0).Item("mx10_asigTurno"))
      ' Cleared so that a caller reading the ByRef objRegistro only sees an object when the shift
      ' branch below creates one.
      objRegistro = Nothing

      '        mensaje del estado
      If IsDBNull(objUltReg.Rows.Item(0).Item("mx10_asigTurno")) Then
         '       Revisar si existe un registro abierto
         Registro = ultima_Marcacion(objUltReg)

         '        Se pone el valor en la variable para que se use mas adelante...
         If Registro.Trim <> "" Then
            ' Registro holds the column name of the latest filled mark, as returned by
            ' ultima_Marcacion. Its value in row 0 is the reference time for the staleness test. A
            ' DBNull there becomes Nothing, so no comparison is attempted.
            VarCmpTurno = IIf(IsDBNull(objUltReg.Rows.Item(0).Item(Registro)), Nothing, objUltReg.Rows.Item(0).Item(Registro))
         Else
            VarCmpTurno = Nothing
         End If

         If VarCmpTurno <> Nothing Then
            ' Without a shift, the record is stale only when the last mark is not after the new
            ' one and more than 720 minutes (12 hours) earlier. Example: last mark 08:00 and new
            ' mark 20:30 give 750 minutes, so boAR is True. A new mark at 19:00 gives 660 minutes,
            ' so the record stays open.
            boAR = IIf(VarCmpTurno <= FechadeMarca, IIf(DateDiff(DateInterval.Minute, VarCmpTurno, FechadeMarca) > 720, True, False), False)
         Else
            boAR = False
         End If
         objconf.EscribirLog(DirLog, "AI Evaluacion de Reg. Sin Turno (Fecha de Turno/Fecha Marcacion/Diferencia ) :" & Convert.ToString(VarCmpTurno) & " / " & _
                                     "" & FechadeMarca.ToString & "/" & DateDiff(DateInterval.Hour, VarCmpTurno, FechadeMarca), 1)
      Else
         ' With a shift, the reference is the scheduled exit time, mx13_fh4_turno, not the last
         ' real mark.
         VarCmpTurno = objUltReg.Rows.Item(0).Item("mx13_fh4_turno")
         If VarCmpTurno <> Nothing Then
            ' The limit is 360 minutes (6 hours) past the scheduled exit. Example: scheduled exit
            ' 18:00 and mark 00:30 the next day give 390 minutes, so a new cycle starts through
            ' AlgCompletos. A mark at 23:00 gives 300 minutes and keeps completing this record.
            boAR = IIf(VarCmpTurno <= FechadeMarca, IIf(DateDiff(DateInterval.Minute, VarCmpTurno, FechadeMarca) > 360, True, False), False)
         End If

         objconf.EscribirLog(DirLog, "AI Evaluacion de Reg. Con Turno  (Fecha de Turno/Fecha Marcacion/Diferencia) :" & VarCmpTurno.ToString & " / " & _
                               "" & FechadeMarca.ToString & "/" & DateDiff(DateInterval.Hour, VarCmpTurno, FechadeMarca), 1)
      End If

      boVerTurno = False

      '     Verificar si sigue marcando como algoritmo incompleto o no!
      If boAR Then
         objconf.EscribirLog(DirLog, "AI entra a AC", 1)
         ' The open record is treated as abandoned, and this mark is processed by the
         ' complete-record algorithm as the start of a new cycle.
         AlgCompletos(objEmpleado, FechadeMarca, cnbase)
      Else

         '        Verificando si un AI se ajusto a un turno posteriormente 
         If IsDBNull(objUltReg.Rows.Item(0).Item("mx10_asigTurno")) Then
            ' The shift lookup runs only when TAOP is left at its default of 0. Any other value
            ' skips it and keeps the record shiftless.
            If TAOP = 0 Then
               ' Uses the form-level IdPersona, not objEmpleado, to search for a shift assignment
               ' that covers the mark date.
               Dim idAsigTurno As Object = objAsigna.Busca_Asiganacion_Turnos(IdPersona, FechadeMarca, objUltReg)

               If idAsigTurno > 0 Then
                  objAsigna.Cargar_AsignacionTurno_Encontrado(IdPersona, idAsigTurno, objUltReg)
                  boVerTurno = True
               End If
            End If

            ' The found shift is copied into row 0 in memory. Because objUltReg is ByRef, the
            ' caller and every later check in this method see the new mx10_asigTurno and the
            ' scheduled times.
            If boVerTurno And objAsigna.mx10_ID <> 0 Then

               objUltReg.Rows.Item(0).Item("Mx10_AsigTurno") = objAsigna.mx10_ID
               objUltReg.Rows.Item(0).Item("Mx13_FH1_Turno") = objAsigna.mx10_FH1
               ' An empty break time becomes DBNull. The pair FH2/FH3 both null is later read as
               ' "shift without break", which selects the simpler branch and disables the break
               ' buttons.
               objUltReg.Rows.Item(0).Item("Mx13_FH2_Turno") = IIf(objAsigna.mx10_FH2 = Nothing, DBNull.Value, objAsigna.mx10_FH2)
               objUltReg.Rows.Item(0).Item("Mx13_FH3_Turno") = IIf(objAsigna.mx10_FH3 = Nothing, DBNull.Value, objAsigna.mx10_FH3)
               objUltReg.Rows.Item(0).Item("Mx13_FH4_Turno") = objAsigna.mx10_FH4

            End If
         End If

         '         Se pone el estado...
         If IsDBNull(objUltReg.Rows.Item(0).Item("mx10_asigTurno")) Then
            ' Still no shift, so state D3 is set and the user must pick the mark type from
            ' buttons. Nothing is written to the record in this branch.
            VarEstado = "D3"
            lblTurno.Text = "Usted no tiene Turno Asignado"
            lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
            lblHora.Text = FechadeMarca.ToString
            Me.Visible = True
            Dim coleccFase1 As New Collection
            swicth_Paneles(Panel_Activo.Panel_Botones)

            '       Retorna la ultima marcacion
            Select Case UCase(ultima_Marcacion(objUltReg))
               ' The offered buttons depend on the last filled mark column, so only the steps
               ' after it are available. Example: when the last mark is MX13_FH2 (break start),
               ' only EC and S are offered.
               Case ""
                  coleccFase1.Add("E")
                  coleccFase1.Add("SC")
                  coleccFase1.Add("EC")
                  coleccFase1.Add("S")
               Case "MX13_FH1"
                  coleccFase1.Add("SC")
                  coleccFase1.Add("EC")
                  coleccFase1.Add("S")
               Case "MX13_FH2"
                  coleccFase1.Add("EC")
                  coleccFase1.Add("S")
               Case "MX13_FH3"
                  coleccFase1.Add("S")
               Case "MX13_FH4"

                  ' When all four marks are already filled, only the NN option is passed to
                  ' Botonera.
                  coleccFase1.Add("NN")

            End Select

            ' Botonera builds the visible buttons from the collected codes. The collection is not
            ' needed afterwards.
            Botonera(coleccFase1)

            coleccFase1 = Nothing

            ' Starts the timer that waits for the user's button choice on the panel just shown.
            IniciaTimerAccion()

         Else


            '        Buscando el registro que puede cerrar el incompleto ...
            Dim lvconf As MxCL_ConfXML

            ' A second configuration reader. It supplies IDPunto and IDCliente for the stored and
            ' failed events.
            lvconf = New MxCL_ConfXML(FileConf)

            boMarcaReg = False


            ' Both writers share the caller's connection. objRegistro stores accepted marks, and
            ' LvObjRegEvn stores rejected ones as failed events.
            objRegistro = New MxCl_RegEventos(cnbase)
            LvObjRegEvn = New MxCl_EvnFallido(cnbase)

            '           Si no viene la colacion con el turno asignado y 
            If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh2_turno")) And _
                IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh3_turno")) Then

               ' Shift without break. The exit window has only a lower bound, P5 minutes before
               ' the scheduled exit, with no upper limit. Example: exit 18:00 and P5 = 15 accept
               ' any mark from 17:45 onward. This check runs before the entry window.
               If CDate(objUltReg.Rows.Item(0).Item("mx13_fh4_turno")).AddMinutes(-CDbl(lvParam.P5)) <= FechadeMarca Then

                  '                          Si la marcacion NO ESTA VACIA...
                  swicth_Paneles(Panel_Activo.Panel_Mensaje)
                  If sMSG = "" Then
                     lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                  End If
                  lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                  lblHora.Text = FechadeMarca.ToString

                  '                 Primera marcacion del ciclo return marcacion de salida
                  If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh4")) Then

                     '                       Actualizar el turno con las PDN Correspondientes ...
                     objRegistro.Fecha_Server = FechasHoras
                     objRegistro.FechaHoraServer = FechaHoraServer
                     ' es_completo decides how the exit is stored. When it is True, the call
                     ' passes 1 in the flag position and then runs calculos_Registros on the
                     ' record. Otherwise it passes 0 and skips the calculations.
                     If es_completo(Id_RegistroEvento, cnbase) Then

                        ' The mark time fills the fourth mark slot and the matching slot of the
                        ' later group. The other mark slots are left as Nothing.
                        objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                   0, 0, Nothing, Nothing,
                                                                   Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca,
                                                                   Nothing, Nothing, Nothing,
                                                                   Nothing, 0, 0, 0, 0, 1,
                                                                   "", -1, "",
                                                                   lvconf.IDPunto, Nothing, 0, 0)

                        ' Runs only after the exit has been stored, so the calculations see the
                        ' closed record. It uses the form-level objPersonal for the person id.
                        Call calculos_Registros(Id_RegistroEvento, objEmpleado.idEmpresa, objPersonal.IdPersonal, cnbase)
                        boCompleto = True
                        objconf.EscribirLog(DirLog, "-", 1)
                        objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                        objconf.EscribirLog(DirLog, "AI de Marcacion de Salida : " & FechadeMarca.ToString, 1)
                     Else
                        objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                   0, 0, Nothing, Nothing,
                                                                   Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca,
                                                                   Nothing, Nothing, Nothing,
                                                                   Nothing, 0, 0, 0, 0, 0,
                                                                   "", -1, "",
                                                                   lvconf.IDPunto, Nothing, 0)
                        boCompleto = True
                        objconf.EscribirLog(DirLog, "-", 1)
                        objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                        objconf.EscribirLog(DirLog, "Algoritmo de Marcacion de Salida : " & FechadeMarca.ToString, 1)

                     End If

                     ' Message, printed ticket and end-of-mark handling all run after the insert,
                     ' using the S (exit) code.
                     Retorna_MSG("S")
                     Imprimir(MSG_Impresora("S"), FechasHoras)
                     Fin_Marcacion()

                  Else
                     LvObjRegEvn.Fecha_Server = FechasHoras
                     LvObjRegEvn.FechaHoraServer = FechaHoraServer
                     ' The exit was already recorded, so a second exit mark is kept as a failed
                     ' event against the assigned shift. The user sees the DM message.
                     LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)

                     Retorna_MSG("DM")

                  End If

                  ' Set for both the accepted and the rejected exit, so the manual button panel is
                  ' not shown.
                  boMarcaReg = True
               Else

                  ' Entry window for a shift without break, inclusive on both sides. Example:
                  ' entry 08:00 and P5 = 15 accept marks from 07:45 to 08:15. Marks outside both
                  ' windows leave boMarcaReg False.
                  If CDate(objUltReg.Rows.Item(0).Item("mx13_fh1_turno")).AddMinutes(-CDbl(lvParam.P5)) <= FechadeMarca And _
                        CDate(objUltReg.Rows.Item(0).Item("mx13_fh1_turno")).AddMinutes(CDbl(lvParam.P5)) >= FechadeMarca Then

                     '                          Si la marcacion NO ESTA VACIA...

                     swicth_Paneles(Panel_Activo.Panel_Mensaje)


                     If sMSG = "" Then
                        lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                     End If

                     lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                     lblHora.Text = FechadeMarca.ToString

                     '                 Primera marcacion del ciclo return marcacion de salida
                     If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh1")) Then
                        objRegistro.Fecha_Server = FechasHoras
                        objRegistro.FechaHoraServer = FechaHoraServer
                        ' The mark time goes into the first mark slot and the first slot of the
                        ' later group. The flag passed is -1, and es_completo is not consulted for
                        ' an entry.
                        objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                  0, 0, FechadeMarca, Nothing,
                                                                  Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing,
                                                                  Nothing, Nothing, Nothing,
                                                                  Nothing, 0, 0, 0, 0, -1,
                                                                  "", -1, "",
                                                                  lvconf.IDPunto, Nothing, 0, 0)

                        ' Set before the message calls so that the display reset after the
                        ' branches runs for this entry too.
                        boCompleto = True


                        ' Debe ser retorna mensaje (inicio de jornada)
                        Retorna_MSG("E")
                        Imprimir(MSG_Impresora("E"), FechasHoras)
                        Fin_Marcacion()

                        objconf.EscribirLog(DirLog, "-", 1)
                        objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                        objconf.EscribirLog(DirLog, "AI Marcacion de Entrada : " & FechadeMarca.ToString, 1)

                     Else
                        LvObjRegEvn.Fecha_Server = FechasHoras
                        LvObjRegEvn.FechaHoraServer = FechaHoraServer
                        LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)
                        Retorna_MSG("DM")
                     End If

                     boMarcaReg = True

                  End If

               End If

            Else

               ' Shift with break. The exit window is checked first and again has only a lower
               ' bound, so any mark from P5 minutes before the scheduled exit onward counts as an
               ' exit, even if the break marks are missing.
               If CDate(objUltReg.Rows.Item(0).Item("mx13_fh4_turno")).AddMinutes(-CDbl(lvParam.P5)) <= FechadeMarca Then

                  '                          Si la marcacion NO ESTA VACIA...

                  swicth_Paneles(Panel_Activo.Panel_Mensaje)


                  If sMSG = "" Then
                     lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                  End If

                  lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                  lblHora.Text = FechadeMarca.ToString

                  '                 Primera marcacion del ciclo return marcacion de salida
                  If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh4")) Then

                     ' The exit is stored only when proceso_decisionSecuencia returns False for
                     ' mx13_fh4. When it returns True, nothing is stored or rejected here, but
                     ' boMarcaReg still becomes True.
                     If proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh4") = False Then

                        '                          Actualizar el turno con las PDN Correspondientes ...
                        objRegistro.Fecha_Server = FechasHoras
                        objRegistro.FechaHoraServer = FechaHoraServer
                        If es_completo(Id_RegistroEvento, cnbase) Then

                           objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                      0, 0, Nothing, Nothing,
                                                                      Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca,
                                                                      Nothing, Nothing, Nothing,
                                                                      Nothing, 0, 0, 0, 0, 1,
                                                                      "", -1, "",
                                                                      lvconf.IDPunto, Nothing, 0, 0)

                           Call calculos_Registros(Id_RegistroEvento, objEmpleado.idEmpresa, objPersonal.IdPersonal, cnbase)
                           boCompleto = True
                           objconf.EscribirLog(DirLog, "-", 1)
                           objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                           objconf.EscribirLog(DirLog, "AI de Marcacion de Salida : " & FechadeMarca.ToString, 1)
                        Else

                           objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                      0, 0, Nothing, Nothing,
                                                                      Nothing, FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca,
                                                                      Nothing, Nothing, Nothing,
                                                                      Nothing, 0, 0, 0, 0, 0,
                                                                      "", -1, "",
                                                                      lvconf.IDPunto, Nothing, 0, 0)
                           boCompleto = True
                           objconf.EscribirLog(DirLog, "-", 1)
                           objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                           objconf.EscribirLog(DirLog, "AI Marcacion de Salida : " & FechadeMarca.ToString, 1)

                        End If
                        ' Unlike the shift-without-break exit path, this path queues the record
                        ' for synchronization through objSinUnico after storing it.
                        objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                        Retorna_MSG("S")
                        Imprimir(MSG_Impresora("S"), FechasHoras)
                        Fin_Marcacion()

                     End If

                  Else

                     ' A repeated exit is rejected as a failed event only when asegurar_Marcacion
                     ' returns False for the configured gap between marks. When it returns True,
                     ' the repeated mark is neither stored nor rejected here.
                     If asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, Horarios_Marcacion.Marcacion_Salida) = False Then

                        LvObjRegEvn.Fecha_Server = FechasHoras
                        LvObjRegEvn.FechaHoraServer = FechaHoraServer
                        LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)
                        Retorna_MSG("DM")

                     End If


                  End If

                  ' Covers every outcome of the exit window, including the silent ones, so the
                  ' button panel is skipped.
                  boMarcaReg = True

               Else

                  ' Return-from-break window, ±P5 minutes around mx13_fh3_turno. It is tested
                  ' before the break-start window, so the later step wins wherever they overlap.
                  If CDate(objUltReg.Rows.Item(0).Item("mx13_fh3_turno")).AddMinutes(-CDbl(lvParam.P5)) <= FechadeMarca And _
                        CDate(objUltReg.Rows.Item(0).Item("mx13_fh3_turno")).AddMinutes(CDbl(lvParam.P5)) >= FechadeMarca Then
                     '                          Si la marcacion NO ESTA VACIA...

                     If CDate(objUltReg.Rows.Item(0).Item("mx13_fh2_turno")).AddMinutes(-CDbl(lvParam.P5)) <= FechadeMarca And _
                           CDate(objUltReg.Rows.Item(0).Item("mx13_fh2_turno")).AddMinutes(CDbl(lvParam.P5)) >= FechadeMarca Then
                        ' Here the mark is inside both break windows, which happens with a short
                        ' break. Example: break 13:00–13:30 with P5 = 20 gives windows of
                        ' 12:40–13:20 and 13:10–13:50. A mark at 13:15 then fills whichever of FH2
                        ' or FH3 is still empty, in that order.
                        swicth_Paneles(Panel_Activo.Panel_Mensaje)

                        If sMSG = "" Then
                           lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                        End If
                        lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                        lblHora.Text = FechadeMarca.ToString

                        '                 Primera marcacion del ciclo return marcacion de salida
                        If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh2")) Then
                           ' Besides the sequence check, esta_dentro_marcacion must accept the
                           ' mark against the configured gap for mx13_fh2. If it does not, the
                           ' mark is stored as a failed event.
                           If proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh2") = False Then
                              '                          Actualizar el turno con las PDN Correspondientes ...
                              If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh2", FechadeMarca, Lapso_EntreMarcaciones) Then

                                 objRegistro.Fecha_Server = FechasHoras
                                 objRegistro.FechaHoraServer = FechaHoraServer
                                 ' Break start fills the second mark slot and the second slot of
                                 ' the later group, with flag -1. The record is then queued for
                                 ' synchronization and the SC message and ticket are issued.
                                 objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                            0, 0, Nothing, FechadeMarca,
                                                                            Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing,
                                                                            Nothing, Nothing, Nothing,
                                                                            Nothing, 0, 0, 0, 0, -1,
                                                                            "", -1, "",
                                                                            lvconf.IDPunto, Nothing, 0, 0)

                                 objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                 Retorna_MSG("SC")
                                 Imprimir(MSG_Impresora("SC"), FechasHoras)
                                 Fin_Marcacion()
                                 boCompleto = True
                                 objconf.EscribirLog(DirLog, "-", 1)
                                 objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                 objconf.EscribirLog(DirLog, "AI Marcacion de Salida Colacion : " & FechadeMarca.ToString, 1)
                              Else


                                 LvObjRegEvn.Fecha_Server = FechasHoras
                                 LvObjRegEvn.FechaHoraServer = FechaHoraServer
                                 LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)


                                 Retorna_MSG("DM")
                              End If
                           End If

                        ElseIf IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh3")) Then
                           ' Reached only when FH2 is already filled, so a mark inside both
                           ' windows now completes the return from break.
                           If proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh3") = False Then


                              If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh3", FechadeMarca, Lapso_EntreMarcaciones) Then

                                 objRegistro.Fecha_Server = FechasHoras
                                 objRegistro.FechaHoraServer = FechaHoraServer
                                 objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                            0, 0, Nothing, Nothing,
                                                                            FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing,
                                                                            Nothing, Nothing, Nothing,
                                                                            Nothing, 0, 0, 0, 0, -1,
                                                                            "", -1, "",
                                                                            lvconf.IDPunto, Nothing, 0, 0)


                                 objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                 Retorna_MSG("EC")
                                 Imprimir(MSG_Impresora("EC"), FechasHoras)
                                 Fin_Marcacion()
                                 boCompleto = True
                                 objconf.EscribirLog(DirLog, "-", 1)
                                 objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                 objconf.EscribirLog(DirLog, "AI Marcacion de Entrada Colacion : " & FechadeMarca.ToString, 1)
                              Else

                                 LvObjRegEvn.Fecha_Server = FechasHoras
                                 LvObjRegEvn.FechaHoraServer = FechaHoraServer
                                 LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)


                                 Retorna_MSG("DM")
                              End If
                           End If
                        Else
                           ' Both break marks already exist. A mark that asegurar_Marcacion
                           ' rejects is logged as a failed event under the break-start type.
                           If asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, Horarios_Marcacion.Marcacion_Salida_Colacion) = False Then

                              LvObjRegEvn.Fecha_Server = FechasHoras
                              LvObjRegEvn.FechaHoraServer = FechaHoraServer
                              LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)
                              Retorna_MSG("DM")

                           End If
                        End If
                     Else

                        ' The mark lies only in the return-from-break window. An empty FH3 is
                        ' filled even when FH2 was never marked.
                        If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh3")) Then

                           swicth_Paneles(Panel_Activo.Panel_Mensaje)
                           lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                           lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                           lblHora.Text = FechadeMarca.ToString

                           If proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh3") = False Then

                              ' When the gap check fails, the labels are refreshed and a failed
                              ' event is stored with the DM message.
                              If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh3", FechadeMarca, Lapso_EntreMarcaciones) Then

                                 If proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh3") = False Then
                                    objRegistro.FechaHoraServer = FechaHoraServer
                                    objRegistro.Fecha_Server = FechasHoras
                                    objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                               0, 0, Nothing, Nothing,
                                                                               FechadeMarca, Nothing, Nothing, Nothing, FechadeMarca, Nothing,
                                                                               Nothing, Nothing, Nothing,
                                                                               Nothing, 0, 0, 0, 0, -1,
                                                                               "", -1, "",
                                                                               lvconf.IDPunto, Nothing, 0, 0)

                                    objSinUnico.Agregar_RegaCola(Id_RegistroEvento)

                                    Retorna_MSG("EC")
                                    Imprimir(MSG_Impresora("EC"), FechasHoras)
                                    Fin_Marcacion()
                                    boCompleto = True
                                    objconf.EscribirLog(DirLog, "-", 1)
                                    objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                    objconf.EscribirLog(DirLog, "AI Marcacion de Entrada Colacion : " & FechadeMarca.ToString, 1)
                                 End If


                              Else

                                 swicth_Paneles(Panel_Activo.Panel_Mensaje)
                                 lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                                 lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                                 lblHora.Text = FechadeMarca.ToString
                                 LvObjRegEvn.Fecha_Server = FechasHoras
                                 LvObjRegEvn.FechaHoraServer = FechaHoraServer
                                 LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)
                                 Retorna_MSG("DM")

                              End If
                           End If

                        Else

                           ' FH3 already filled. A repeated return-from-break mark is rejected
                           ' only when asegurar_Marcacion returns False.
                           If asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, Horarios_Marcacion.Marcacion_Entrada_Colacion) = False Then

                              swicth_Paneles(Panel_Activo.Panel_Mensaje)
                              lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                              lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                              lblHora.Text = FechadeMarca.ToString

                              LvObjRegEvn.Fecha_Server = FechasHoras
                              LvObjRegEvn.FechaHoraServer = FechaHoraServer
                              LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)
                              Retorna_MSG("DM")

                           End If

                        End If
                     End If
                     ' Set for every path inside the return-from-break window, including those
                     ' that store nothing.
                     boMarcaReg = True
                  Else

                     ' Break-start window, ±P5 minutes around mx13_fh2_turno. It is reached only
                     ' when the mark is outside both the exit and return-from-break windows.
                     If CDate(objUltReg.Rows.Item(0).Item("mx13_fh2_turno")).AddMinutes(-CDbl(lvParam.P5)) <= FechadeMarca And _
                               CDate(objUltReg.Rows.Item(0).Item("mx13_fh2_turno")).AddMinutes(CDbl(lvParam.P5)) >= FechadeMarca Then
                        swicth_Paneles(Panel_Activo.Panel_Mensaje)

                        lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                        lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                        lblHora.Text = FechadeMarca.ToString
                        If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh2")) Then

                           If proceso_decisionSecuencia(objUltReg.Rows(0), "mx13_fh2") = False Then

                              ' Same gap check as the overlapping case. A passing mark becomes the
                              ' SC break start, and a failing one becomes a failed event.
                              If esta_dentro_marcacion(objUltReg.Rows(0), "mx13_fh2", FechadeMarca, Lapso_EntreMarcaciones) Then

                                 objRegistro.Fecha_Server = FechasHoras
                                 objRegistro.FechaHoraServer = FechaHoraServer
                                 objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                            0, 0, Nothing, FechadeMarca,
                                                                            Nothing, Nothing, Nothing, FechadeMarca, Nothing, Nothing,
                                                                            Nothing, Nothing, Nothing,
                                                                            Nothing, 0, 0, 0, 0, -1,
                                                                            "", -1, "",
                                                                            lvconf.IDPunto, Nothing, 0, 0)

                                 objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                                 Retorna_MSG("SC")
                                 Imprimir(MSG_Impresora("SC"), FechasHoras)
                                 Fin_Marcacion()
                                 boCompleto = True
                                 objconf.EscribirLog(DirLog, "-", 1)
                                 objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                                 objconf.EscribirLog(DirLog, "AI Marcacion de Salida Colacion : " & FechadeMarca.ToString, 1)
                              Else
                                 LvObjRegEvn.Fecha_Server = FechasHoras
                                 LvObjRegEvn.FechaHoraServer = FechaHoraServer
                                 LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)

                                 Retorna_MSG("DM")
                              End If

                           End If

                        Else

                           If asegurar_Marcacion(objUltReg.Rows(0), FechadeMarca, Lapso_EntreMarcaciones, Horarios_Marcacion.Marcacion_Salida_Colacion) = False Then
                              LvObjRegEvn.Fecha_Server = FechasHoras
                              LvObjRegEvn.FechaHoraServer = FechaHoraServer
                              LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)
                              Retorna_MSG("DM")

                           End If
                        End If

                        boMarcaReg = True
                     Else

                        ' Entry window for a shift with break, the last one tested. A mark outside
                        ' all four windows leaves boMarcaReg False.
                        If CDate(objUltReg.Rows.Item(0).Item("mx13_fh1_turno")).AddMinutes(-CDbl(lvParam.P5)) <= FechadeMarca And _
                           CDate(objUltReg.Rows.Item(0).Item("mx13_fh1_turno")).AddMinutes(CDbl(lvParam.P5)) >= FechadeMarca Then
                           '                          Si la marcacion NO ESTA VACIA...
                           swicth_Paneles(Panel_Activo.Panel_Mensaje)

                           lblTurno.Text = "Tiene Asignado " & objturno.Nombre
                           lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
                           lblHora.Text = FechadeMarca.ToString

                           '                 Primera marcacion del ciclo return marcacion de salida
                           If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh1")) Then
                              objRegistro.Fecha_Server = FechasHoras
                              objRegistro.FechaHoraServer = FechaHoraServer
                              ' The entry is stored with flag -1 and queued for synchronization. A
                              ' second entry when FH1 is already filled goes to the failed-event
                              ' branch below.
                              objRegistro.agregar_RegEventos(Id_RegistroEvento, 0, 0, 0, 0,
                                                                         0, 0, FechadeMarca, Nothing,
                                                                         Nothing, Nothing, FechadeMarca, Nothing, Nothing, Nothing,
                                                                         Nothing, Nothing, Nothing,
                                                                         Nothing, 0, 0, 0, 0, -1,
                                                                         "", -1, "",
                                                                         lvconf.IDPunto, Nothing, 0, 0)

                              objSinUnico.Agregar_RegaCola(Id_RegistroEvento)
                              Retorna_MSG("E")
                              Imprimir(MSG_Impresora("E"), FechasHoras)
                              Fin_Marcacion()

                              boCompleto = True
                              objconf.EscribirLog(DirLog, "-", 1)
                              objconf.EscribirLog(DirLog, "ID Persona : " & objEmpleado.IdPersonal, 1)
                              objconf.EscribirLog(DirLog, "AI Marcacion de Entrada : " & FechadeMarca.ToString, 1)
                           Else
                              LvObjRegEvn.Fecha_Server = FechasHoras
                              LvObjRegEvn.FechaHoraServer = FechaHoraServer
                              LvObjRegEvn.agregar_RegFallidos(0, lvconf.IDCliente, lvconf.IDPunto, objEmpleado.idSucursal, objUltReg.Rows.Item(0).Item("MX10_ASIGTURNO"), FechasHoras, Nothing, 0)
                              Retorna_MSG("DM")


                           End If

                           boMarcaReg = True

                        End If


                     End If
                  End If

               End If

            End If


            ' Only a stored mark resets the activation flag and display. Rejected or silently
            ' ignored marks leave them as they were.
            If boCompleto Then
               Control_Activacion = False
               control_ActivacionDisplay(True)
            End If

            ' The mark matched no scheduled window, so the user is asked to classify it by hand,
            ' as in the no-shift case but with state E3.
            If Not boMarcaReg Then

               Dim coleccFase1 As New Collection

               Me.Visible = True

               swicth_Paneles(Panel_Activo.Panel_Botones)
               swicth_Paneles(Panel_Activo.Panel_Botones)

               '               Retorna la ultima marcacion
               Select Case UCase(ultima_Marcacion(objUltReg))
                  ' Same mapping from last filled mark to offered buttons as the no-shift branch.
                  ' Example: an empty record offers all four steps.
                  Case ""
                     coleccFase1.Add("E")
                     coleccFase1.Add("SC")
                     coleccFase1.Add("EC")
                     coleccFase1.Add("S")
                  Case "MX13_FH1"
                     coleccFase1.Add("SC")
                     coleccFase1.Add("EC")
                     coleccFase1.Add("S")
                  Case "MX13_FH2"
                     coleccFase1.Add("EC")
                     coleccFase1.Add("S")
                  Case "MX13_FH3"
                     coleccFase1.Add("S")
                  Case "MX13_FH4"
                     coleccFase1.Add("NN")

               End Select

               Botonera(coleccFase1)
               coleccFase1 = Nothing

               '             Ocultando los botones de colacion si no existen en el turno ...
               If IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh2_turno")) And _
                  IsDBNull(objUltReg.Rows.Item(0).Item("mx13_fh3_turno")) Then
                  ' A shift without break times disables the break buttons after Botonera has
                  ' built them, so that order must be kept.
                  BtnSalColacion.Enabled = False
                  BtnEntColacion.Enabled = False
               End If


               lblTurno.Text = "Tiene Asignado " & objturno.Nombre
               lblPersona.Text = objEmpleado.Nombre & " " & objEmpleado.APaterno & " " & objEmpleado.AMaterno
               lblHora.Text = FechadeMarca.ToString
               VarEstado = "E3"
               ' Receives the mark time, P5 and the record row. It is called only when the mark
               ' fell outside every window.
               Call marcacion_UmbralCercano(FechadeMarca, lvParam.P5, objUltReg.Rows(0), 0)

               ' Waits for the user's button choice, as in the no-shift branch.
               IniciaTimerAccion()
            End If

            ' Releases the failed-event writer. objRegistro stays set because it is returned to
            ' the caller through the ByRef parameter.
            LvObjRegEvn = Nothing

         End If

         ' Releases the configuration reader. This happens only on the path that did not hand the
         ' mark to AlgCompletos.
         objconf = Nothing

      End If


   End Function

#End Region

End Class
