' Drives the display form's menu actions, message panel, ticket printing and timers for attendance
' marks. Retorna_MSG turns an operation code into the shown message, records the last mark for
' success codes, logs it and ends the marking. Ejecucion_Algoritmos loads parameters, the shift
' assignment and the last event record on one connection, then hands off to the presence, complete
' or incomplete algorithm. Muestrate and Apagate show and hide the form, and timer_Activacion and
' TimerControlClave hide it again after a configured number of seconds. Imprimir picks one of
' three printing paths from the configured printer name.
Imports MxStdBioSign
Imports MxStdBioSign.MxCL_ConfXML
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip

Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Timers
Imports System.Data.OleDb
Imports System.Runtime.InteropServices


Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the display text for an operation code, matched case-insensitively through UCase.
    ''' Only the six success codes (H2, E, EE2, SC, EC, S) append the person's notice and store the
    ''' last event and its time. An unknown code leaves Message empty, so the label goes blank and
    ''' the empty text is still logged. Every call, informational codes such as ST and AT included,
    ''' ends in Fin_Marcacion.
    ''' </summary>
    Private Sub Retorna_MSG(ByVal Op As String)
        Dim Message As String = ""
        Dim AvisoPersona As String = ""
        Dim ObjConfXML As New MxCL_ConfXML(Mx_Def_Generales.FileConf)


        ' The notice is appended only when its stored date is today's date from FechaHoraReal;
        ' otherwise AvisoPersona stays empty and the success text ends with a bare newline.
        If Mx_Def_Generales.FechaAvisoPersona.Date = FechaHoraReal.Date Then
            'Se carga el aviso de la persona
            AvisoPersona = Mx_Def_Generales.AvisoPersona
        End If


        Select Case UCase(Op)

            Case "KK"
                Message = "Persona no reconocida por BioSign."
            Case "J1"
                Message = "Huella no reconocida."
            Case "JA"
                Message = "Dirigirse a Recursos Humanos, usted posee una ausencia en el dia de Hoy."
            Case "F1"
                Message = "Dirigirse a Recursos Humanos."
            Case "D2"
                Message = "La aplicacion no permite marcaciones con Turno sin Asignar"
            Case "H2"
                Message = "Se ha Registrado correctamente su entrada al Turno" & vbNewLine & AvisoPersona
                ' H2 is stored in Evento_MarcaUlt as E, the same value that code E stores.
                Evento_MarcaUlt = UCase("E")
                FechaMarcaUlt = FechaHoraReal()

            Case "E"
                Message = "Se ha Registrado correctamente su entrada al Turno" & vbNewLine & AvisoPersona
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()

            Case "EE2" 'Entrada Turno evento restringido
                Message = "Se ha Registrado correctamente su Turno" & vbNewLine & AvisoPersona
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()

            Case "SC"
                Message = "Se ha Registrado correctamente su Salida a Colación" & vbNewLine & AvisoPersona
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()

            Case "EC"
                Message = "Se ha Registrado correctamente su Entrada de Colación" & vbNewLine & AvisoPersona
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()

            Case "S"
                Message = "Se ha Registrado correctamente su Salida" & vbNewLine & AvisoPersona
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()

            Case "DM"
                Message = "Ud. ya marco, no se pueden hacer 2 marcaciones tan seguidas"
            Case "CL"
                Message = "Se ha producido un Error en la aplicacion con la conexión a la Base de Datos"
            Case "ST"
                Message = "Coloque su dedo en el Lector para registrarse"
            Case "RT"
                Message = "Reintente su marcacion."
            Case "AT"
                Message = "Espere un momento, cargando display de marcación."
        End Select
        ' The dash line separates this message from earlier entries in the log.
        ObjConfXML.EscribirLog(DirLog, "-", 1)
        ObjConfXML.EscribirLog(DirLog, "Mensaje Display : " & Message, 1)

        'Panel con mensaje
        Call swicth_Paneles(Panel_Activo.Panel_Mensaje)

        LblMensaje.Text = Message

        Call Fin_Marcacion()
    End Sub

    Private Sub Actualizahoradisplay()
        lblHora.Text = FechaHoraReal.ToString
        ' Refresh repaints the label at once instead of waiting for the next paint message.
        lblHora.Refresh()
    End Sub


    ''' <summary>
    ''' Prepares the helpers on cnbase and picks the marking algorithm. Order matters: parameters
    ''' load first because objpara.P5 feeds the assignment lookup and P4 becomes RegAsig, and the
    ''' turn is read from MX04_ID only after any reset below. Presence staff always go to
    ''' AlgPresencia; others go to AlgCompletos when traer_ultimoReg returns no rows, and to
    ''' AlgIncompleto with those rows otherwise.
    ''' </summary>
    Private Sub Ejecucion_Algoritmos(ByVal objEmpleado As MxCL_Personal, ByVal FechaHora As DateTime, ByRef cnbase As OleDbConnection)
        Dim dsAsignacion As New DataTable
        Dim objEvntReg As MxCl_RegEventos
        Dim IdPersonal As Double
        Dim ObjLog As MxCL_ConfXML

        FechasHoras = FechaHora
        IdPersonal = objEmpleado.IdPersonal
        ObjLog = New MxCL_ConfXML(FileConf)
        objEvento = New MxCl_EvntNoAsign(cnbase)
        objpara = New MxCl_Parametro(cnbase)
        objAsigna = New MxCl_AsignacionTurnos(cnbase)
        objturno = New MxCl_Turno(cnbase)
        ObjConfXML = New MxCL_ConfXML(FileConf)

        tmrIngreso.Enabled = False

        ObjLog.EscribirLog(DirLog, "Inicio Ejecuccion Algoritmo", 1)
        ObjLog.EscribirLog(DirLog, "Base de Datos: " & cnbase.Provider, 1)

        'Se cargan parametros
        objpara.VeParametros(IdPersonal)

        'Verifica si tiene o no una asiganacion de turno 

        'Pasa3 mes para atras y 3 adelante
        ObjLog.EscribirLog(DirLog, "Lee asignaciòn de turno", 1)

        'Ver funcion de LeeAsignacionTurnos 
        objAsigna.LeeAsignacionTurnos(objpara.P5, IdPersonal, FechasHoras, 1)


        'Asignacion 
        TA = objAsigna.mx10_ID
        ' ERE stays False when TA is 0, so no closed-record check is made and nothing is reset.
        Dim ERE As Boolean
        If Not TA = 0 Then
            ERE = objAsigna.Busca_AsigTurno_RegEvento_Cerrado(TA)
        End If
        ObjLog.EscribirLog(DirLog, "Turno Asignado: " & TA, 1)
        ' An assignment whose event record is already closed is discarded: TA and the helper's IDs
        ' and four times are cleared, so LeerTurno below reads turn 0. The log line above still
        ' shows the assignment from before this reset.
        If ERE = True Then
            TA = 0
            objAsigna.MX04_ID = 0
            objAsigna.mx10_ID = 0
            objAsigna.mx10_FH1 = Nothing
            objAsigna.mx10_FH2 = Nothing
            objAsigna.mx10_FH3 = Nothing
            objAsigna.mx10_FH4 = Nothing
        End If

        RegAsig = objpara.P4
        'Obtiene los datos del turno asignado
        objturno.LeerTurno(objAsigna.MX04_ID)

        objEvntReg = New MxCl_RegEventos(cnbase)

        ' Whether this table has rows decides the branch below; the log text treats a row as a
        ' record left open today.
        dsAsignacion = objEvntReg.traer_ultimoReg(IdPersonal)

        If dsAsignacion.Rows.Count = 0 Then
            ObjLog.EscribirLog(DirLog, "No se encontraron registros abiertos el dìa de hoy", 1)
            If objEmpleado.Presencia = tipo_personal.Presencia Then
                ObjLog.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                AlgCompletos(objEmpleado, FechaHora, cnbase)
            End If
        Else

            If objEmpleado.Presencia = tipo_personal.Presencia Then
                ObjLog.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else
                ObjLog.EscribirLog(DirLog, "Se encontro un registro abierto el dìa de hoy", 1)
                'tiene un trabajo sin cerrar, averiguo cual cerro
                AlgIncompleto(objEmpleado, FechaHora, cnbase, dsAsignacion, objEvntReg, 0)
            End If

        End If
        ObjLog = Nothing
    End Sub
    ''' <summary>
    ''' Closes and disposes any open code-entry window first, then makes the form visible, restarts
    ''' the clock timer, refreshes the time and brings the form to the front with TopMost and
    ''' Activate.
    ''' </summary>
    Private Sub Muestrate()

        If Not obx_FrmMarcacion Is Nothing Then
            obx_FrmMarcacion.Close()
            obx_FrmMarcacion.Dispose()
        End If

        Me.Visible = True
        TimerHora.Enabled = True
        Call Actualizahoradisplay()
        Opacity = 1
        TopMost = True
        Activate()
        Me.Refresh()

        Dim Aux As Long


    End Sub
    ''' <summary>
    ''' Undoes Muestrate: fully transparent, clock stopped, hidden and off the taskbar, with the
    ''' person and turn labels blanked. Retorna_MSG("AT") leaves the waiting message ready for the
    ''' next showing, and clearing Activo_BloqueInicial lets the next Activate_form run
    ''' Bloque_Inicial again.
    ''' </summary>
    Public Sub Apagate()

        Opacity = 0
        TimerHora.Enabled = False
        Me.Visible = False
        ShowInTaskbar = False
        lblTurno.Text = ""
        lblPersona.Text = ""

        Call Retorna_MSG("AT")
        Call ApagaTimerAccion()

        Activo_BloqueInicial = False

    End Sub

    Private Sub DisplayLectura()

        'Panel con mensaje
        Call swicth_Paneles(Panel_Activo.Panel_Mensaje)
        ' Retorna_MSG switches to the message panel itself as well, then logs and ends the
        ' marking.
        Call Retorna_MSG("ST")

    End Sub

    ''' <summary>
    ''' Shows any text without logging and without calling Fin_Marcacion, unlike Retorna_MSG.
    ''' </summary>
    Private Sub DisplayMensaje(ByVal Mensaje As String)

        'Panel con mensaje
        Call swicth_Paneles(Panel_Activo.Panel_Mensaje)

        LblMensaje.Text = Mensaje

    End Sub

    ''' <summary>
    ''' Only the panel changes; no message is written or logged.
    ''' </summary>
    Private Sub DisplayRegistro()

        'Panel con mensaje
        Call swicth_Paneles(Panel_Activo.Panel_Botones)

    End Sub


    ''' <summary>
    ''' Salir is set before Close so MxFr_Display_Closing lets the close through instead of
    ''' cancelling it. This exit also stops the flag timer, while mnuSalir_Click logs the exit
    ''' instead.
    ''' </summary>
    Private Sub mnitmSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnitmSalir.Click

        If Ico_Actualizacion.Visible Then
            Ico_Actualizacion.Visible = False
        End If

        Salir = True
        ApagarTimerBandera()
        pAutentia = Nothing
        System.GC.Collect()
        Me.Close()
        Application.Exit()

    End Sub

    Private Sub mnuSelecImpresora_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSelecImpresora.Click
        ' Shown modally, so the form is disposed only after the user closes it.
        Dim objMyTickets As New MxFr_Tickets
        objMyTickets.ShowDialog()
        objMyTickets.Dispose()
        objMyTickets = Nothing
    End Sub


    ''' <summary>
    ''' Forces a synchronisation only when none is running. The periodic timer is off during the
    ''' work, and SHOWDIALOGSYNC holds 1 in the configuration file while Sincronizar and
    ''' FechasdeProceso run, then goes back to 0.
    ''' </summary>
    Private Sub mnuForzeSin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuForzeSin.Click
        Dim ObjXML As MxStdBioSign.MxCL_ConfXML

        If FlagSincronizando = False Then  'si es uno hay proceso en marcha
            oProcesos.ApagarTimer()

            ObjXML = New MxStdBioSign.MxCL_ConfXML(FileConf)

            ObjXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")

            oProcesos.Sincronizar()
            oProcesos.FechasdeProceso()
            ObjXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
            oProcesos.EncenderTimer()
        End If

    End Sub

    ''' <summary>
    ''' Logs the exit time, then sets Salir so the Closing handler does not cancel, and ends the
    ''' application.
    ''' </summary>
    Private Sub mnuSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSalir.Click
        Dim ObjConfXML As New MxCL_ConfXML(FileConf)


        ObjConfXML.EscribirLog(DirLog, "-", 1)
        ObjConfXML.EscribirLog(DirLog, "Salio de Aplicacion :" & CDate(FechaHoraReal).ToString, 1)

        ObjConfXML = Nothing
        Salir = True
        pAutentia = Nothing
        System.GC.Collect()
        Me.Close()
        Application.Exit()

    End Sub

    Private Sub mnuAcerca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAcerca.Click
        Dim Ventana As New MxFr_AcercaDe

        Ventana.ShowDialog()
        Ventana.Dispose()
        Ventana = Nothing

    End Sub


    Private Sub mnuMarcacionesDia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMarcacionesDia.Click

        Try
            ' bMarcaActiva keeps a single daily-marks window open; Activate_form sets it back to
            ' False, but only when it finds frm_Marcaciones.
            If bMarcaActiva = False Then
                frm_Marcaciones2 = New MxFr_MarcacionesDiarias2(Me)
                frm_Marcaciones2.Show()
                bMarcaActiva = True
            End If
        Catch ex As Exception
            ' Errors while opening the window are shown to the user, not logged.
            MessageBox.Show("Error: " & ex.Message.ToString, "BIOSIGN", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Closes the identity window if there is one, hides the display and restarts the form through
    ''' InicioForm with the same sender and arguments.
    ''' </summary>
    Private Sub mnuInicioMarca_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuInicioMarca.Click


        If Not IsNothing(objVerIdentidad) Then
            objVerIdentidad.Close()
            objVerIdentidad = Nothing
        End If
        Call Apagate()
        Call InicioForm(sender, e)

    End Sub

    Private Sub mnuIdentidad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIdentidad.Click
        If IsNothing(objVerIdentidad) Then
            objVerIdentidad = New MxFr_VerificaIdent
        Else
            ' A window whose bEstadoVentana is Cerrado is replaced with a new instance; otherwise the
            ' existing window is shown again.
            If objVerIdentidad.bEstadoVentana = MxFr_VerificaIdent.EstadoVentana.Cerrado Then
                objVerIdentidad = Nothing
                objVerIdentidad = New MxFr_VerificaIdent
            End If
        End If

        ' The display is hidden and ni_Ok removed from view before the identity window is shown.
        Call Apagate()

        ni_Ok.Visible = False
        objVerIdentidad.Show()

    End Sub

    ''' <summary>
    ''' Runs the repair tool only when its executable is in DirWork; otherwise just a log line is
    ''' written. A sync runs first unless one is in progress, with the same timer and SHOWDIALOGSYNC
    ''' steps as mnuForzeSin_Click but without FechasdeProceso.
    ''' </summary>
    Private Sub mnuRepararBD2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRepararBD2.Click
        Dim ObjConfXML As MxCL_ConfXML

        'Se comprueba que exista el ejecutable
        If Existe_Ejecutable(DirWork, "MxReparador.exe") Then
            ObjConfXML = New MxCL_ConfXML(FileConf)

            'Primera Sincronizacion
            ObjConfXML.EscribirLog(DirLog, "Se procedera a sincronizar.", 1)

            If FlagSincronizando = False Then  'si es uno hay proceso en marcha
                oProcesos.ApagarTimer()
                ObjConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")
                oProcesos.Sincronizar()
                ObjConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
                oProcesos.EncenderTimer()
            End If

            ObjConfXML.EscribirLog(DirLog, "Se procedera a ejecutar reparador.", 1)

            ' The repair tool is launched even when the sync was skipped because FlagSincronizando
            ' was set.
            Call Lanzar_AppReparadorBD("MxReparador", "FennoFen", "SECUENCIA")
        Else
            ObjConfXML = New MxCL_ConfXML(FileConf)
            ObjConfXML.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
        End If
        ObjConfXML = Nothing

    End Sub

    '*18-11-2011*
    Public Sub Imprimir(ByVal Variable As String, ByVal Valor As String)
        ' Prints a ticket with the person, turn label, Variable and Valor on the printer named by
        ' IMPRESORA in the configuration; an empty name prints nothing. A name with the first
        ' matched substring gets raw text commands written straight to LPT1, one with the second
        ' group goes through PrintDocument and PrintDocument1_Print, and any other name is sent as
        ' a raw string through RawPrinterHelper, only if it is installed.
        Dim ObjTickets As New MxCL_ConfXML(FileConf)
        Dim Impresora As String
        Impresora = ObjTickets.ExtraerValoresXML(FileConf, "IMPRESORA")

        Dim Archivo As StreamWriter
        Dim lpt1 As IntPtr
        Dim Msg$
        Dim file As FileStream
        Dim ATTRIBUTES As SECURITY_ATTRIBUTES

        If (Impresora <> "") And (Impresora <> vbNullString) Then

            ' ToLower makes this test case-insensitive, as ToUpper does for the next group.
            If InStr(Impresora.ToLower, "zebra") > 0 Then

                LPTPORT = "LPT1"
                ' The port is opened as a file with CreateFile and wrapped in a FileStream, so the
                ' commands below go to the device without a print driver.
                hPort = CreateFile(LPTPORT, GENERIC_WRITE, 2, ATTRIBUTES, 3, 0, 0)
                lpt1 = New IntPtr(hPort)
                ' False means the stream does not own the handle, which is why CloseHandle is
                ' called separately after the stream is closed.
                file = New System.IO.FileStream(lpt1, System.IO.FileAccess.Write, False)
                Archivo = New StreamWriter(file)


                Archivo.WriteLine(" ")
                Archivo.WriteLine("N")

                ' Each ticket line is one command of the same form, its text in double quotes from
                ' Chr(34) and ended by CRLF; only the second number changes, stepping by 30 from 0
                ' to 180.
                Archivo.Write("A150,0,0,4,1,1,N,")
                Archivo.Write(Chr(34))
                Archivo.Write("-*-")
                Archivo.Write(Chr(34))
                Archivo.Write(vbCrLf)

                Archivo.Write("A150,30,0,4,1,1,N,")
                Archivo.Write(Chr(34))
                Archivo.Write(NombrePersona)
                Archivo.Write(Chr(34))
                Archivo.Write(vbCrLf)


                Archivo.Write("A150,60,0,4,1,1,N,")
                Archivo.Write(Chr(34))
                Archivo.Write(lblTurno.Text.Trim)
                Archivo.Write(Chr(34))
                Archivo.Write(vbCrLf)


                Archivo.Write("A150,90,0,4,1,1,N,")
                Archivo.Write(Chr(34))
                Archivo.Write("Se ha Registrado: ")
                Archivo.Write(Chr(34))
                Archivo.Write(vbCrLf)


                Archivo.Write("A150,120,0,4,1,1,N,")
                Archivo.Write(Chr(34))
                Archivo.Write(Variable)
                Archivo.Write(Chr(34))
                Archivo.Write(vbCrLf)


                Archivo.Write("A150,150,0,4,1,1,N,")
                Archivo.Write(Chr(34))
                Archivo.Write(Valor)
                Archivo.Write(Chr(34))
                Archivo.Write(vbCrLf)

                Archivo.Write("A150,180,0,4,1,1,N,")
                Archivo.Write(Chr(34))
                Archivo.Write("-*-")
                Archivo.Write(Chr(34))
                Archivo.Write(vbCrLf)


                ' P1 follows all the field lines, and Flush before Close pushes the buffered text
                ' out to the port.
                Archivo.WriteLine("P1")

                Archivo.Flush()
                Archivo.Close()
                file.Close()

                retval = CloseHandle(hPort)


            ElseIf InStr(Impresora.ToUpper, "SEWOO") > 0 Or InStr(Impresora.ToUpper, "VENDOR") > 0 Or InStr(Impresora.ToUpper, "XEROX PHASER 3117") > 0 Then

                ' The page handler reads the text from VariableAux and ValorAux, so they are set
                ' just before Print, which raises PrintPage on this thread before returning.
                Dim pd As New PrintDocument
                pd.PrinterSettings.PrinterName = Impresora

                AddHandler pd.PrintPage, AddressOf PrintDocument1_Print

                ' IsValid is False for a name that is not an installed printer; then a warning box
                ' is shown and nothing prints.
                If pd.PrinterSettings.IsValid Then
                    pd.DocumentName = "BioSign"
                    VariableAux = Variable
                    ValorAux = Valor

                    pd.Print()
                Else
                    MessageBox.Show("Printer is not available.", "Program05", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else

                ' ValidaImpresora returns False for an unknown name, and then nothing is printed
                ' or logged.
                If ValidaImpresora(Impresora) Then
                    Try
                        Dim pd As New PrintDialog
                        Dim output As String

                        output = NombrePersona & vbNewLine
                        output = output & lblTurno.Text & vbNewLine
                        output = output & "Se ha Registrado: " & vbNewLine
                        output = output & Variable & vbNewLine & Valor & vbNewLine & vbNewLine

                        'Corte de papel
                        output = output & Chr(29) & "VB" & Chr(0)

                        pd.PrinterSettings = New System.Drawing.Printing.PrinterSettings
                        ' The whole ticket, paper-cut sequence included, goes to the named printer
                        ' as one raw string.
                        RawPrinterHelper.SendStringToPrinter(Impresora, output)

                        ' Only this path clears NombrePersona after printing; its failures are
                        ' logged, not shown.
                        NombrePersona = ""
                    Catch ex As Exception
                        ObjTickets.EscribirLog(DirLog, "Error al imprimir ticket: " & ex.Message, 1)
                    End Try

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws four text blocks down the page in points, 8 from the left and starting 3 from the top.
    ''' LineHeight is the font height less 2, rounded to an Integer, and each block moves TicketHead
    ''' down one and a half lines. For example, a height of 16 gives LineHeight 14 and steps of 7
    ''' and 14, so TicketHead goes 3, 24, 45, 66.
    ''' </summary>
    Private Sub PrintDocument1_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)


        Dim TicketWidth As Integer = 8
        Dim TicketHead As Integer = 3
        Dim LineHeight As Integer
        Dim LaFuente As New Font("Microsoft Sans Serif", 10)

        e.Graphics.PageUnit = GraphicsUnit.Point

        LineHeight = LaFuente.GetHeight(e.Graphics) - 2

        e.Graphics.DrawString(NombrePersona, LaFuente, Brushes.Black, TicketWidth, TicketHead)
        TicketHead = TicketHead + (LineHeight * 0.5) : TicketHead = TicketHead + LineHeight
        e.Graphics.DrawString(lblTurno.Text, LaFuente, Brushes.Black, TicketWidth, TicketHead)
        TicketHead = TicketHead + (LineHeight * 0.5) : TicketHead = TicketHead + LineHeight
        e.Graphics.DrawString("Se ha Registrado:", LaFuente, Brushes.Black, TicketWidth, TicketHead)
        TicketHead = TicketHead + (LineHeight * 0.5) : TicketHead = TicketHead + LineHeight
        e.Graphics.DrawString(VariableAux & vbNewLine & ValorAux & vbNewLine & vbNewLine, LaFuente, Brushes.Black, TicketWidth, TicketHead)
        TicketHead = TicketHead + (LineHeight * 0.5) : TicketHead = TicketHead + LineHeight

        'clean

        VariableAux = ""
        ' Both values are cleared after drawing, so a later page printed without Imprimir setting
        ' them again draws empty lines there.
        ValorAux = ""
        LaFuente.Dispose()

        ' The ticket is always a single page.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Compares the name exactly, case included, with each installed printer; the whole list is
    ''' scanned even after a match, and an empty list gives False.
    ''' </summary>
    Public Function ValidaImpresora(ByVal Nombre As String) As Boolean
        ValidaImpresora = False

        For Each impresoras As String In PrinterSettings.InstalledPrinters
            If impresoras.ToString = Nombre Then
                ValidaImpresora = True
            End If
        Next
    End Function

    ''' <summary>
    ''' Creates the flag timer once, with SynchronizingObject set to the form so Elapsed runs on the
    ''' UI thread, then restarts it with lapso_VerBandera as its interval.
    ''' </summary>
    Private Function Activa_Ver_Flag()
        If IsNothing(TmrVerificaBandera) Then
            TmrVerificaBandera = New Timers.Timer With {.SynchronizingObject = Me}
        End If
        TmrVerificaBandera.Enabled = True
        TmrVerificaBandera.Interval = lapso_VerBandera
        TmrVerificaBandera.Start()

    End Function


    ''' <summary>
    ''' Outside a system shutdown, a close is cancelled unless Salir or SalidaDeAplicacion is set,
    ''' so the form keeps running. During a shutdown, flagged by WndProc, the close is allowed and
    ''' End stops the process at once.
    ''' </summary>
    Private Sub MxFr_Display_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If SystemShutdown = False Then
            If Salir = False And SalidaDeAplicacion = False Then
                e.Cancel = True
                pAutentia = Nothing
            End If
        Else
            e.Cancel = False
            End
        End If
    End Sub

    Private Sub Ico_Actualizacion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ico_Actualizacion.Click
        oProcesos.frmActualizador.Show()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' The flag is set before MyBase.WndProc handles the message; this handler only ever sets
        ' it to True.
        If m.Msg = WM_QUERYENDSESSION Then
            ' System is shutting down
            SystemShutdown = True
        End If
        MyBase.WndProc(m)
    End Sub

    Private Property SystemShutdown() As Boolean
        Get
            Return m_SystemShutdown
        End Get
        Set(ByVal Value As Boolean)
            m_SystemShutdown = Value
        End Set
    End Property

#Region "Evento show que el dislay manda al sistema cuando la banda de sangre se detecta"

    ''' <summary>
    ''' Disposes any open daily-marks window, then, when BandaSangre is set, prepares a new capture:
    ''' FlagCapturando on, UltReg and VarEstado reset and the action timer stopped. Bloque_Inicial
    ''' runs on its own connection only once until Apagate clears Activo_BloqueInicial, and the
    ''' Finally closes that connection even if it throws. The form is shown whenever nothing throws;
    ''' errors are only logged.
    ''' </summary>
    Private Sub Activate_form()

        Dim myObjConfXML As New MxCL_ConfXML(FileConf)
        Try
            If Not Mx_Def_Generales.frm_Marcaciones Is Nothing Then
                frm_Marcaciones.Dispose()
                frm_Marcaciones.Close()
                Mx_Def_Generales.frm_Marcaciones = Nothing
                bMarcaActiva = False

            End If

            If BandaSangre Then
                FlagCapturando = True
                Dim aux As Long = 0
                UltReg = 0
                VarEstado = ""  'N Flag Transcision Definitiva Con Huella
                ApagaTimerAccion()
                If Not Activo_BloqueInicial Then
                    Dim CnBase As New OleDbConnection(strCon)
                    CnBase.Open()
                    Try
                        Reinicio_Form()
                        Bloque_Inicial(CnBase, False, 0)
                        Activo_BloqueInicial = True
                    Finally
                        CnBase.Close()
                    End Try
                    CnBase = Nothing
                End If
            End If
            Muestrate()
        Catch ex As Exception
            myObjConfXML.EscribirLog(Mx_Def_Generales.DirLog, "-ERROR EN ACTIVATE FORM-", 1)
            myObjConfXML.EscribirLog(Mx_Def_Generales.DirLog, ex.Message, 1)
            myObjConfXML.EscribirLog(Mx_Def_Generales.DirLog, "+*+*+*+*+*+*+*+*+*+*+*+*+*+", 1)
            myObjConfXML = Nothing
        End Try

    End Sub

    Private Sub ni_Ok_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ni_Ok.MouseDown
        If e.Button = MouseButtons.Left Then
            Call Apagate()
            Call InicioForm(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Starts the one-second check timer, creating it on first use, and stamps Fecha_Activacion,
    ''' the time timer_Activacion_Elapsed measures from. A manual call also runs Activate_form; an
    ''' automatic one only restarts the countdown.
    ''' </summary>
    Private Sub control_ActivacionDisplay(Optional ByVal Es_Automatica As Boolean = False)
        If IsNothing(timer_Activacion) Then
            timer_Activacion = New System.Timers.Timer(1000) With {.SynchronizingObject = Me}
        End If


        timer_Activacion.Start()

        Fecha_Activacion = FechaHoraReal()

        If Es_Automatica = False Then
            Activate_form()
        End If


    End Sub

    Private Sub timer_Activacion_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles timer_Activacion.Elapsed

        ' Compares the elapsed seconds with lapso_Inactividad once Control_Activacion is True,
        ' otherwise with lapso_Activacion. When reached, the timer is closed and released, the
        ' display hidden and Control_Activacion set, and this code never sets it back, so later
        ' countdowns use lapso_Inactividad. For example, with lapso_Activacion 30 and the stamp at
        ' second 0, the tick at second 30 hides the form.
        If DateDiff(DateInterval.Second, Fecha_Activacion, FechaHoraReal) >= IIf(Control_Activacion = True, lapso_Inactividad, lapso_Activacion) Then 'si han pasado n segundos
            timer_Activacion.Enabled = False 'apago el timer
            timer_Activacion.Close()
            timer_Activacion = Nothing
            Apagate()
            Control_Activacion = True

        End If

    End Sub
#End Region


#Region "Desarrollo del control de teclas apretadas en el teclado"

    Private Sub MxFr_Display_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' KeyCode is used as a Boolean here, so any key other than Keys.None passes.
        If e.KeyCode Then
            ' Keys 1 to 4, on the top row or the numeric keypad, press the matching button only
            ' while the button panel is shown and that button is enabled. KeyPreview brings them
            ' here also when a button kept the focus after a click.
            If (e.KeyCode = Keys.NumPad1 Or e.KeyCode = Keys.D1) And btnEntrada.Enabled = True And PnlBtn.Visible = True Then
                Call btnEntrada_Click(sender, e)
            End If
            If (e.KeyCode = Keys.NumPad2 Or e.KeyCode = Keys.D2) And BtnSalColacion.Enabled = True And PnlBtn.Visible = True Then
                Call BtnSalColacion_Click(sender, e)
            End If
            If (e.KeyCode = Keys.NumPad3 Or e.KeyCode = Keys.D3) And BtnEntColacion.Enabled = True And PnlBtn.Visible = True Then
                Call BtnEntColacion_Click(sender, e)
            End If
            If (e.KeyCode = Keys.NumPad4 Or e.KeyCode = Keys.D4) And BtnSalida.Enabled = True And PnlBtn.Visible = True Then
                Call BtnSalida_Click(sender, e)
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Values 0 to 3 follow the order of keys 1 to 4 in the key handler; Marcacion_Nula is 4.
    ''' </summary>
    Enum Horarios_Marcacion
        Marcacion_Entrada = 0
        Marcacion_Salida_Colacion = 1
        Marcacion_Entrada_Colacion = 2
        Marcacion_Salida = 3
        Marcacion_Nula = 4
    End Enum

    Enum Decision_Marca
        Marcacion_Inferior
        Marcacion_Superior
        Marcacion_Nula
    End Enum

    ''' <summary>
    ''' Selects what swicth_Paneles shows: the marking buttons or the message label.
    ''' </summary>
    Enum Panel_Activo
        Panel_Botones
        Panel_Mensaje
    End Enum

    ''' <summary>
    ''' Like Muestrate, but it neither closes the code-entry window nor changes Visible, and it
    ''' calls Activate before setting TopMost.
    ''' </summary>
    Private Sub Muestrate_ModoNormal()


        TimerHora.Enabled = True
        Call Actualizahoradisplay()
        Opacity = 1

        Activate()

        TopMost = True

        Dim Aux As Long


    End Sub
    ''' <summary>
    ''' Ends code-entry mode by stopping its timer and clearing FlagMarcaRut.
    ''' </summary>
    Public Sub Deshabilita_ModoClave()
        TimerControlClave.Enabled = False
        TimerControlClave.Stop()
        FlagMarcaRut = False
    End Sub
    Private Sub TimerControlClave_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerControlClave.Elapsed

        ' With Lapso_ActivoClave 20 and FechaHoraActivado at second 0, the first tick at second 20
        ' or later ends the mode and hides the display.
        If DateDiff(DateInterval.Second, FechaHoraActivado, FechaHoraReal) >= Lapso_ActivoClave Then 'si han pasado n segundos
            Deshabilita_ModoClave()
            Call Apagate()
        End If

    End Sub

    ''' <summary>
    ''' Hides the display, then opens the code-entry dialog modally on a fresh connection. A
    ''' non-zero Id_Persona shows the form, starts the code-mode timer and runs Bloque_Inicial for
    ''' that person with FlagMarcaRut True; the connection and dialog are disposed either way. If a
    ''' dialog already exists it is only brought to the top.
    ''' </summary>
    Private Sub mnuMarcacionClave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMarcacionClave.Click
        FlagMarcaRut = False

        Call Apagate()


        If IsNothing(obx_FrmMarcacion) Then

            Dim CnBase As New OleDbConnection(strCon)


            CnBase.Open()

            obx_FrmMarcacion = New MxFr_MarcacionClave
            obx_FrmMarcacion.cnx_SQL = CnBase

            obx_FrmMarcacion.ShowDialog()

            If obx_FrmMarcacion.Id_Persona <> 0 Then
                FlagMarcaRut = True
                Call Muestrate_ModoNormal()
                TimerControlClave.Enabled = True
                TimerControlClave.Start()
                If IsNothing(timer_Activacion) Then
                    timer_Activacion = New System.Timers.Timer(1000) With {.SynchronizingObject = Me}
                End If
                Fecha_Activacion = FechaHoraReal()
                Call Bloque_Inicial(CnBase, FlagMarcaRut, obx_FrmMarcacion.Id_Persona)
            End If
            CnBase.Dispose()
            CnBase = Nothing
            obx_FrmMarcacion.Dispose()
            obx_FrmMarcacion = Nothing
        Else
            obx_FrmMarcacion.TopMost = True
        End If
    End Sub
    ''' <summary>
    ''' Imprimir passes an unfilled instance to CreateFile; Sequential keeps the three Integer
    ''' fields in declaration order.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Public Structure SECURITY_ATTRIBUTES
        Private nLength As Integer
        Private lpSecurityDescriptor As Integer
        Private bInheritHandle As Integer
    End Structure
End Class
