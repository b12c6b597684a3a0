' Runs the attendance display form: it shows and hides the display, turns marking result codes
' into on-screen messages, picks which marking algorithm runs for a person, prints a receipt on
' the configured printer and handles the tray and menu commands. The display is shown through
' Activate_form or the key-marking menu and hidden again by Apagate, either from a menu or when
' timer_Activacion or TimerControlClave finds its time limit passed. Closing is cancelled unless
' Salir, SalidaDeAplicacion or the session-end flag is set, so every exit command sets one of them
' before calling Close. State passes between methods through fields such as Activo_BloqueInicial,
' TA and the objects built in Ejecucion_Algoritmos.
Imports FennoFen.Mx_Def_Generales
Imports MxSincronizacion.MxCL_Procesos
Imports MxSincronizacion.MxCl_ProcessActualizador

Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form
#Region "Estructuras/Enumeraciones"
    ''' <summary>
    ''' The four marking moments of a workday in order, with Marcacion_Nula (4) after them for no
    ''' moment.
    ''' </summary>
    Enum Horarios_Marcacion
        Marcacion_Entrada = 0
        Marcacion_Salida_Colacion = 1
        Marcacion_Entrada_Colacion = 2
        Marcacion_Salida = 3
        Marcacion_Nula = 4
    End Enum
    Enum Decision_Marca
        Marcacion_Inferior = 0
        Marcacion_Superior = 1
        Marcacion_Nula = 2
    End Enum
    ''' <summary>
    ''' Values handed to swicth_Paneles to choose between the button panel and the message panel.
    ''' </summary>
    Enum Panel_Activo As Integer
        Panel_Botones = 0
        Panel_Mensaje = 1
    End Enum
    ''' <summary>
    ''' Layout handed to CreateFile when Imprimir opens the LPT1 port; it is passed without its
    ''' fields being set, so they keep their default zero.
    ''' </summary>
    Structure SECURITY_ATTRIBUTES
        Private nLength As Integer
        Private lpSecurityDescriptor As Integer
        Private bInheritHandle As Integer
    End Structure
#End Region
#Region "Rutinas Interfaces Grafica"
    ''' <summary>
    ''' Maps a result code, compared without regard to case, to the text shown in LblMensaje. Only
    ''' the success codes (H2, E, EE2, SC, EC, S) record the last event and its time; H2 is stored
    ''' as "E", so a later reader sees it as a plain entry. Any other code, or one with no Case,
    ''' leaves the message empty, yet it is still logged and shown, and Fin_Marcacion is always
    ''' called at the end.
    ''' </summary>
    Private Sub Retorna_MSG(ByVal Op As String)
        Dim Mensaje As String
        Dim cMensaje As String
        Dim ObjConfLOG As MxStdBioSign.MxCL_ConfXML
        Mensaje = ""
        cMensaje = ""
        ObjConfLOG = New MxStdBioSign.MxCL_ConfXML(FileConf)
        ' The person's notice is added below the success messages only on the day it is dated for;
        ' on other days cMensaje stays empty and just a blank line follows.
        If FechaAvisoPersona.Date = FechaHoraReal.Date Then cMensaje = AvisoPersona
        Select Case UCase(Op)
            Case "KK"
                'Persona no reconocida BioSign
                Mensaje = "Persona no reconocida por BioSign."
            Case "J1"
                'Huella no reconocida por BioSign
                Mensaje = "Huella no reconocida."
            Case "JA"
                'NO se permite marcacion, porque posee una ausencia.
                Mensaje = "Dirigirse a Recursos Humanos, usted posee una ausencia en el dia de Hoy."
            Case "F1"
                'No se puede Registrar no posee turnos asignados Para el dia de Hoy.
                Mensaje = "Dirigirse a Recursos Humanos."
            Case "D2"
                Mensaje = "La aplicacion no permite marcaciones con Turno sin Asignar"
            Case "H2"
                Mensaje = "Se ha Registrado correctamente su entrada al Turno" & vbNewLine & cMensaje
                Evento_MarcaUlt = UCase("E")
                FechaMarcaUlt = FechaHoraReal()
            Case "E"
                'Entrada
                Mensaje = "Se ha Registrado correctamente su entrada al Turno" & vbNewLine & cMensaje
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()
            Case "EE2"
                Mensaje = "Se ha Registrado correctamente su Turno" & vbNewLine & cMensaje
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()
            Case "SC"
                'Salida Colacion
                Mensaje = "Se ha Registrado correctamente su Salida a Colación" & vbNewLine & cMensaje
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()
            Case "EC"
                'Entrada a colacion
                Mensaje = "Se ha Registrado correctamente su Entrada de Colación" & vbNewLine & cMensaje
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()
            Case "S"
                'Salida
                Mensaje = "Se ha Registrado correctamente su Salida" & vbNewLine & cMensaje
                Evento_MarcaUlt = UCase(Op)
                FechaMarcaUlt = FechaHoraReal()
            Case "DM"
                Mensaje = "Ud. ya marco, no se pueden hacer 2 marcaciones tan seguidas"
            Case "CL"
                Mensaje = "Se ha producido un Error en la aplicacion con la conexión a la Base de Datos"
            Case "ST"
                Mensaje = "Coloque su dedo en el Lector para registrarse"
            Case "RT"
                Mensaje = "Reintente su marcacion."
            Case "AT"
                Mensaje = "Espere un momento, cargando display de marcación."
        End Select
        'Ajustes para proyecto unico BioSign
        ObjConfLOG.EscribirLog(DirLog, "-", 1)
        ObjConfLOG.EscribirLog(DirLog, "Mensaje Display : " & Mensaje, 1)
        swicth_Paneles(Panel_Activo.Panel_Mensaje)
        LblMensaje.Text = Mensaje
        Fin_Marcacion()
    End Sub
    Private Sub ActualizaHoraDisplay()
        lblHora.Text = FechaHoraReal.ToString
        lblHora.Refresh()
    End Sub
#End Region
#Region "Buscar Algoritmo.."
    ''' <summary>
    ''' Loads the person's parameters, shift assignment and shift into fields other members read,
    ''' then picks the algorithm. A person who marks presence always goes to AlgPresencia. Anyone
    ''' else goes to AlgCompletos when no open record comes back for them, or to AlgIncompleto when
    ''' one does, with that record table passed along.
    ''' </summary>
    Private Sub Ejecucion_Algoritmos(ByVal objEmpleado As MxCL_Personal, ByVal FechaHora As Date, ByRef cnbase As OleDb.OleDbConnection)
        Dim nidpersona As Double
        Dim ObjConfLOG As MxStdBioSign.MxCL_ConfXML
        Dim objCLRegEvent As MxCl_RegEventos
        Dim ObjEvntCrtdoHoyo As DataTable
        Dim Auxi_TA_Valido As Boolean

        FechasHoras = FechaHora
        nidpersona = objEmpleado.IdPersonal

        ObjEvntCrtdoHoyo = New DataTable
        ObjConfLOG = New MxStdBioSign.MxCL_ConfXML(FileConf)
        objEvento = New MxCl_EvntNoAsign(cnbase)
        objpara = New MxCl_Parametro(cnbase)
        objAsigna = New MxCl_AsignacionTurnos(cnbase)
        objturno = New MxCl_Turno(cnbase)
        ObjConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)

        ' The entry timer is stopped before any database work so it cannot fire again while this
        ' marking is being processed.
        Me.tmrIngreso.Enabled = False
        ObjConfLOG.EscribirLog(DirLog, "Inicio Ejecuccion Algoritmo", 1)
        ObjConfLOG.EscribirLog(DirLog, "Base de Datos: " & cnbase.Provider, 1)

        ' Segun Condicion Laboral .... Pasa la Condicion Laboral
        objpara.VeParametros(nidpersona)
        ObjConfLOG.EscribirLog(DirLog, "Lee asignaciòn de turno", 1)
        ' The assignment is looked up with the person's P5 parameter, the time of the marking and
        ' a literal 1; mx10_ID comes back 0 when no assignment is found, and TA then stays 0.
        objAsigna.LeeAsignacionTurnos(objpara.P5, nidpersona, FechasHoras, 1)
        TA = objAsigna.mx10_ID
        ' Assigning Nothing to a Boolean sets it to False, so with TA = 0 the check below is
        ' skipped and the assignment is kept.
        Auxi_TA_Valido = Nothing
        If TA <> 0 Then Auxi_TA_Valido = objAsigna.Busca_AsigTurno_RegEvento_Cerrado(TA)
        ObjConfLOG.EscribirLog(DirLog, "Turno Asignado: " & CStr(TA), 1)
        ' When the assignment is found to be already closed, every assignment field is cleared, so
        ' the marking goes on as if no shift were assigned and LeerTurno below gets MX04_ID = 0.
        If Auxi_TA_Valido = True Then
            TA = 0
            objAsigna.MX04_ID = 0
            objAsigna.mx10_ID = 0
            objAsigna.mx10_FH1 = Nothing
            objAsigna.mx10_FH2 = Nothing
            objAsigna.mx10_FH3 = Nothing
            objAsigna.mx10_FH4 = Nothing
        End If
        RegAsig = objpara.P4
        objturno.LeerTurno(objAsigna.MX04_ID)

        ' Buscar Registros Incompletos
        objCLRegEvent = New MxCl_RegEventos(cnbase)
        ObjEvntCrtdoHoyo = objCLRegEvent.traer_ultimoReg(CLng(nidpersona))

        '' Si la persona no marco hoy no tendrá registros abiertos
        If ObjEvntCrtdoHoyo.Rows.Count = 0 Then
            ObjConfLOG.EscribirLog(DirLog, "No se encontraron registros abiertos el dìa de hoy", 1)
            '' Aqui pregunta si la persona marca presencia o No
            If objEmpleado.Presencia = tipo_personal.Presencia Then ' Marca Presencia
                ObjConfLOG.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)
                'Ejecutamos algoritmo de Presencia
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else ' No marca presencia
                'Ejecutamos algoritmo de Colaciones
                AlgCompletos(objEmpleado, FechaHora, cnbase)
            End If
        Else
            '' Aqui pregunta si la persona marca presencia o No
            If objEmpleado.Presencia = tipo_personal.Presencia Then ' Marca Presencia
                ObjConfLOG.EscribirLog(DirLog, "Se detecto que la persona marca Presencia", 1)
                'Ejecutamos algoritmo de Presencia
                AlgPresencia(objEmpleado, FechaHora, cnbase)
            Else ' No marca presencia
                ObjConfLOG.EscribirLog(DirLog, "Se encontro un registro abierto el dìa de hoy", 1)
                'Evento Incompleto ( La persona a tomado colacion )
                AlgIncompleto(objEmpleado, FechaHora, cnbase, ObjEvntCrtdoHoyo, objCLRegEvent, 0)
            End If
        End If
        ObjConfLOG = Nothing
    End Sub
#End Region
#Region "Muestrte Apagate"
    ''' <summary>
    ''' Brings the display to the front. Any open key-marking dialog is closed first, and the clock
    ''' timer is restarted, with the time painted at once rather than on the next tick.
    ''' </summary>
    Private Sub Muestrate()
        If Not IsNothing(obx_FrmMarcacion) Then
            obx_FrmMarcacion.Close()
            obx_FrmMarcacion.Dispose()
        End If
        Me.Visible = True
        TimerHora.Enabled = True
        ActualizaHoraDisplay()
        Me.Opacity = 1
        Me.TopMost = True
        Me.Activate()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Hides the display and returns it to its idle state: it stops the clock, clears the person
    ''' and shift labels, leaves the loading message, stops the action timer, and clears
    ''' Activo_BloqueInicial so that the next Activate_form loads the initial block again.
    ''' </summary>
    Public Sub Apagate()
        Me.Opacity = 0
        TimerHora.Enabled = False
        Me.Visible = False
        Me.ShowInTaskbar = False
        lblTurno.Text = ""
        lblPersona.Text = ""
        Me.Retorna_MSG("AT")
        ApagaTimerAccion()
        Activo_BloqueInicial = False
    End Sub
    Private Sub DisplayLectura()
        swicth_Paneles(Panel_Activo.Panel_Mensaje)
        Retorna_MSG("ST")
    End Sub
    Private Sub DisplayMensaje(ByVal Mensaje As String)
        swicth_Paneles(Panel_Activo.Panel_Mensaje)
        LblMensaje.Text = Mensaje
    End Sub
    Private Sub DisplayRegistro()
        swicth_Paneles(Panel_Activo.Panel_Botones)
    End Sub
#End Region
#Region "Incorporacion de Punto al Control Los TrayIcons"
    ''' <summary>
    ''' Setting Salir before Me.Close matters: without it the Closing handler cancels the close and
    ''' the form only stays hidden.
    ''' </summary>
    Private Sub mnitmSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnitmSalir.Click
        If Ico_Actualizacion.Visible Then
            Ico_Actualizacion.Visible = False
        End If

        Salir = True
        ApagarTimerBandera()
        pAutentia = Nothing
        GC.Collect()
        Me.Close()
        Application.Exit()
    End Sub
    Private Sub mnuSelecImpresora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSelecImpresora.Click
        Dim Frd As New MxFr_Tickets
        Frd.ShowDialog()
        Frd.Dispose()
        Frd = Nothing
    End Sub
    ''' <summary>
    ''' Forces a synchronisation unless one is already running. The periodic timer is stopped first
    ''' and restarted only after both calls return, and SHOWDIALOGSYNC is written as "1" only for as
    ''' long as they take.
    ''' </summary>
    Private Sub mnuForzeSin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuForzeSin.Click
        Dim Ob As MxStdBioSign.MxCL_ConfXML
        If Mx_Def_Generales.FlagSincronizando = True Then Exit Sub
        Main.oProcesos.ApagarTimer()
        Ob = New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Ob.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "1")
        Main.oProcesos.Sincronizar()
        Main.oProcesos.FechasdeProceso()
        Ob.GrabaValoresXML(Mx_Def_Generales.FileConf, "SHOWDIALOGSYNC", "0")
        Main.oProcesos.EncenderTimer()
    End Sub
    ''' <summary>
    ''' Same exit path as the tray menu, but logs the exit time first and does not stop the flag
    ''' timer or hide the update icon.
    ''' </summary>
    Private Sub mnuSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSalir.Click

        '#################################################
        'Descarga toda la aplicacion, del Activex y el SDK para reducir el codigo fuente de la persona que se marca
        Dim ObjXML As MxStdBioSign.MxCL_ConfXML
        ObjXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
        ObjXML.EscribirLog(DirLog, "-", 1)
        ObjXML.EscribirLog(DirLog, "Salio de Aplicacion :" & FechaHoraReal.ToString, 1)
        ObjXML = Nothing
        '#################################################
        Salir = True

        pAutentia = Nothing
        GC.Collect()
        Me.Close()
        Application.Exit()
    End Sub

    Private Sub mnuAcerca_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAcerca.Click
        Dim objform As New MxFr_AcercaDe
        objform.ShowDialog()
        objform.Dispose()
        objform = Nothing
    End Sub

    ''' <summary>
    ''' bMarcaActiva keeps a second daily-markings window from opening; Activate_form disposes the
    ''' window and clears the flag again.
    ''' </summary>
    Private Sub mnuMarcacionesDia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMarcacionesDia.Click
        Try
            If Not bMarcaActiva Then
                frm_Marcaciones = New MxFr_MarcacionesDiarias(Me)
                frm_Marcaciones.Show()
                bMarcaActiva = True
            End If
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message.ToString, "BIOSIGN", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Closes an open identity-check window, hides the display, then starts the marking cycle
    ''' through InicioForm.
    ''' </summary>
    Private Sub mnuInicioMarca_Click(sender As Object, e As EventArgs) Handles mnuInicioMarca.Click
        If Not IsNothing(objVerIdentidad) Then
            objVerIdentidad.Close()
            objVerIdentidad = Nothing
        End If
        Me.Apagate()
        InicioForm(sender, e)
    End Sub
    ''' <summary>
    ''' An existing identity window is reused unless its own state says it is closed, in which case
    ''' a new one is built. The display is hidden and the tray icon hidden before it is shown.
    ''' </summary>
    Private Sub mnuIdentidad_Click(sender As Object, e As EventArgs) Handles mnuIdentidad.Click
        If IsNothing(objVerIdentidad) Then
            objVerIdentidad = New MxFr_VerificaIdent()
        Else
            If objVerIdentidad.bEstadoVentana = MxFr_VerificaIdent.EstadoVentana.Cerrado Then
                objVerIdentidad = Nothing
                objVerIdentidad = New MxFr_VerificaIdent()
            End If
        End If
        Me.Apagate()
        ni_Ok.Visible = False
        objVerIdentidad.Show()
    End Sub


    'Metodo para ejecutar modulo de reparacion de base de datos.
    Private Sub mnuRepararBD2_Click(sender As Object, e As EventArgs) Handles mnuRepararBD2.Click
        Dim ObjConfXML As MxStdBioSign.MxCL_ConfXML
        If Existe_Ejecutable(DirWork, "MxReparador.exe") Then
            ObjConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
            ObjConfXML.EscribirLog(DirLog, "Se procedera a sincronizar.", 1)
            'Cuando se sincroniza, los turnos quedan grabados en la BD correctamente
            'Al momento de reparar, se usan los turnos que había en la BD
            'Esto solo aplica si los turnos en la BD están extrañamente mal
            If Not Mx_Def_Generales.FlagSincronizando Then
                Main.oProcesos.ApagarTimer()
                ObjConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "1")
                Main.oProcesos.Sincronizar()
                ObjConfXML.GrabaValoresXML(FileConf, "SHOWDIALOGSYNC", "0")
                Main.oProcesos.EncenderTimer()
            End If
            ObjConfXML.EscribirLog(DirLog, "Se procedera a ejecutar reparador.", 1)
            Lanzar_AppReparadorBD("MxReparador", "FennoFen", "SECUENCIA")
            SalidaDeAplicacion = True
            Application.Exit()
        Else
            ObjConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
            ObjConfXML.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
        End If
        ObjConfXML = Nothing
    End Sub
#End Region
#Region "Impresiones Matriciales Seawoo y Zebra"
    ''' <summary>
    ''' Prints a receipt with the person's name, shift, and the Variable and Valor text on the
    ''' printer named under IMPRESORA in the configuration; an empty name prints nothing. The name
    ''' picks the method: one containing "zebra" (any case) is written straight to LPT1, Sewoo,
    ''' Vendor or Xerox Phaser 3117 names go through a PrintDocument, and any other installed
    ''' printer gets a raw string. The Zebra test comes first, so a name matching both goes to LPT1.
    ''' </summary>
    Public Sub Imprimir(ByVal Variable As String, ByVal Valor As String)
        'Variables a utilizar
        Dim ObjConfXML As MxStdBioSign.MxCL_ConfXML
        Dim Nombre_Impresora As String
        ObjConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
        Nombre_Impresora = ObjConfXML.ExtraerValoresXML(FileConf, "IMPRESORA")
        If Nombre_Impresora <> "" And Nombre_Impresora <> vbNullString Then
            'Si la impresora es matricial
            If InStr(Nombre_Impresora.ToLower, "zebra") > 0 Then
                'Variables
                Dim nHandle As IntPtr
                Dim WrPort As System.IO.FileStream
                Dim WrText As System.IO.StreamWriter
                Dim Security_Att As SECURITY_ATTRIBUTES
                LPTPORT = "LPT1"

                ' The port is opened as a file with the Win32 call, and its handle is wrapped in a
                ' FileStream that does not own it; that is why CloseHandle is still needed after
                ' the stream is closed.
                hPort = CreateFile(LPTPORT, GENERIC_WRITE, FILE_SHARE_WRITE, Security_Att, OPEN_EXISTING, 0, 0)

                Dim ipc As New IntPtr(hPort)
                nHandle = ipc
                WrPort = New System.IO.FileStream(nHandle, System.IO.FileAccess.Write, False)
                WrText = New System.IO.StreamWriter(WrPort)
                WrText.WriteLine(" ")
                WrText.WriteLine("N")
                ' Each printed line uses the same command with its second number raised by 30 (0,
                ' 30, 60 and so on up to 180), and its text is wrapped in double quotes and ends
                ' with CR LF.
                WrText.Write("A150,0,0,4,1,1,N,")
                WrText.Write(Chr(34))
                WrText.Write("-*-")
                WrText.Write(Chr(34))
                WrText.Write(Chr(13))
                WrText.Write(Chr(10))
                WrText.Write("A150,30,0,4,1,1,N,")
                WrText.Write(Chr(34))
                WrText.Write(NombrePersona)
                WrText.Write(Chr(34))
                WrText.Write(Chr(13))
                WrText.Write(Chr(10))
                WrText.Write("A150,60,0,4,1,1,N,")
                WrText.Write(Chr(34))
                WrText.Write(lblTurno.Text.Trim)
                WrText.Write(Chr(34))
                WrText.Write(Chr(13))
                WrText.Write(Chr(10))
                WrText.Write("A150,90,0,4,1,1,N,")
                WrText.Write(Chr(34))
                WrText.Write("Se ha Registrado: ")
                WrText.Write(Chr(34))
                WrText.Write(Chr(13))
                WrText.Write(Chr(10))
                WrText.Write("A150,120,0,4,1,1,N,")
                WrText.Write(Chr(34))
                WrText.Write(Variable)
                WrText.Write(Chr(34))
                WrText.Write(Chr(13))
                WrText.Write(Chr(10))
                WrText.Write("A150,150,0,4,1,1,N,")
                WrText.Write(Chr(34))
                WrText.Write(Valor)
                WrText.Write(Chr(34))
                WrText.Write(Chr(13))
                WrText.Write(Chr(10))
                WrText.Write("A150,180,0,4,1,1,N,")
                WrText.Write(Chr(34))
                WrText.Write("-*-")
                WrText.Write(Chr(34))
                WrText.Write(Chr(13))
                WrText.Write(Chr(10))
                WrText.WriteLine("P1")
                WrText.Flush()
                WrText.Close()
                WrPort.Close()
                retval = CloseHandle(hPort)

            ElseIf InStr(Nombre_Impresora.ToUpper, "SEWOO") > 0 Or InStr(Nombre_Impresora.ToUpper, "VENDOR") > 0 Or InStr(Nombre_Impresora.ToUpper, "XEROX PHASER 3117") > 0 Then
                'Conectar y seleccionar impresora matricial
                Dim pd As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument()
                pd.PrinterSettings.PrinterName = Nombre_Impresora
                AddHandler pd.PrintPage, AddressOf PrintDocument1_Print
                If pd.PrinterSettings.IsValid Then 'Comprueba que la impresora existe
                    pd.DocumentName = ("BioSign")
                    ' The PrintPage handler receives only the event arguments, so the two values
                    ' reach it through these fields, which it clears once drawn.
                    VariableAux = Variable
                    ValorAux = Valor
                    pd.Print()
                Else
                    MessageBox.Show("Printer is not available.", "Program05", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else
                ' Any other printer gets a raw text string, but only if its name matches an
                ' installed printer exactly. Errors while sending are logged, and NombrePersona
                ' is cleared only on this path.
                If ValidaImpresora(Nombre_Impresora) Then 'Funcion que valida si la impresora esta instalada o existe en el computador
                    Try
                        Dim prserev As New PrintDialog
                        Dim write As String
                        write = NombrePersona & vbNewLine
                        write += lblTurno.Text & vbNewLine
                        write += "Se ha Registrado: " & vbNewLine
                        write += Variable & vbNewLine & Valor & vbNewLine & vbNewLine

                        'Saca las filas en blanco que manda el tck
                        write += Chr(29) & "VB" & Chr(0)

                        prserev.PrinterSettings = New System.Drawing.Printing.PrinterSettings

                        'Envía a imprimir
                        RawPrinterHelper.SendStringToPrinter(Nombre_Impresora, write)
                        NombrePersona = ""
                    Catch ex1 As Exception
                        ObjConfXML.EscribirLog(DirLog, "Error al imprimir ticket: " & ex1.Message, 1)
                    End Try
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the four receipt blocks on one page in points; after each block the y position moves
    ''' down by one and a half line heights, rounded to a whole number because ymargin is an
    ''' Integer. If lineHeight were 11, y would go from 3 to 8 (8.5 rounds to even) and then to 19.
    ''' </summary>
    Private Sub PrintDocument1_Print(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        'Variables a utilizar
        Dim x As Integer = 8
        Dim lineHeight As Integer
        Dim ymargin As Integer = 3
        Dim Fnt As New System.Drawing.Font("Microsoft Sans Serif", 10)

        e.Graphics.PageUnit = GraphicsUnit.Point
        lineHeight = Fnt.GetHeight(e.Graphics) - 2

        e.Graphics.DrawString(NombrePersona, Fnt, Brushes.Black, x, ymargin)
        ymargin += lineHeight * 0.5
        ymargin += lineHeight
        e.Graphics.DrawString(lblTurno.Text, Fnt, Brushes.Black, x, ymargin)
        ymargin += lineHeight * 0.5
        ymargin += lineHeight
        e.Graphics.DrawString("Se ha Registrado:", Fnt, Brushes.Black, x, ymargin)
        ymargin += lineHeight * 0.5
        ymargin += lineHeight
        e.Graphics.DrawString(VariableAux & vbNewLine & ValorAux & vbNewLine & vbNewLine, Fnt, Brushes.Black, x, ymargin)
        ymargin += lineHeight * 0.5
        ymargin += lineHeight
        VariableAux = ""
        ValorAux = ""
        Fnt.Dispose()
        ' A single page is printed, so the stored values are cleared after one pass.
        e.HasMorePages = False
    End Sub

    ''' <summary>
    ''' True only when an installed printer's name equals Nombre exactly, case included; the loop
    ''' checks every printer instead of stopping at the first match.
    ''' </summary>
    Public Function ValidaImpresora(ByVal Nombre As String) As Boolean
        Dim sPrinter As String
        Dim bPrintOK As Boolean
        bPrintOK = False
        For Each sPrinter In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If sPrinter.ToString = Nombre Then
                bPrintOK = True
            End If
        Next
        Return bPrintOK
    End Function
#End Region
    'Timer de Verificación de Bandera a través de lapso de tiempo.
    Private Function Activa_Ver_Flag()
        ' SynchronizingObject = Me makes Elapsed run on the form's thread, so the handler can
        ' touch controls. The timer is built only once and is restarted with the current lapse on
        ' later calls.
        If IsNothing(TmrVerificaBandera) Then TmrVerificaBandera = New Timers.Timer() With {.SynchronizingObject = Me}
        TmrVerificaBandera.Enabled = True
        TmrVerificaBandera.Interval = lapso_VerBandera
        TmrVerificaBandera.Start()
    End Function
    ''' <summary>
    ''' Only a session end lets the form close unconditionally, and End then stops the process at
    ''' once. Otherwise the close is cancelled unless Salir or SalidaDeAplicacion was set, so the
    ''' window stays open.
    ''' </summary>
    Private Sub MxFr_Display_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not SystemShutdown Then
            If Not Salir And Not SalidaDeAplicacion Then
                e.Cancel = True
                pAutentia = Nothing
            End If
        Else
            e.Cancel = False
            End
        End If
    End Sub

#Region "Menu Click derecho"
    Private Sub Ico_Actualizacion_Click(sender As Object, e As EventArgs) Handles Ico_Actualizacion.Click
        Main.oProcesos.frmActualizador.Show()
    End Sub
#End Region
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        ' WM_QUERYENDSESSION arrives before the close that a logoff or shutdown triggers, so the
        ' flag is set before the Closing handler checks it.
        If m.Msg = WM_QUERYENDSESSION Then
            SystemShutdown = True
        End If

        Call MyBase.WndProc(m)

    End Sub
    Private Property SystemShutdown() As Boolean
        Get
            Return m_SystemShutdown
        End Get
        Set(ByVal value As Boolean)
            m_SystemShutdown = value
        End Set
    End Property
#Region "Eventos"
    ''' <summary>
    ''' Prepares and shows the display. It disposes any daily-markings window, and when BandaSangre
    ''' is set resets the capture state and loads the initial block once, until Apagate clears
    ''' Activo_BloqueInicial. The connection is closed in Finally even if loading fails. An
    ''' exception is only logged, and the display is then not shown.
    ''' </summary>
    Private Sub Activate_form()
        Dim ConfigFile As New MxStdBioSign.MxCL_ConfXML(FileConf)
        Try
            If Not frm_Marcaciones Is Nothing Then
                frm_Marcaciones.Dispose()
                frm_Marcaciones.Close()
                frm_Marcaciones = Nothing
                bMarcaActiva = False
            End If

            If BandaSangre Then
                FlagCapturando = True

                UltReg = 0
                VarEstado = ""

                ApagaTimerAccion()

                If Not Activo_BloqueInicial Then
                    Dim cnBase As OleDb.OleDbConnection
                    cnBase = New OleDb.OleDbConnection(strCon)
                    cnBase.Open()
                    Try
                        Reinicio_Form()

                        ' Carga el Bloque Inicial.
                        Bloque_Inicial(cnBase, False, 0)
                        Activo_BloqueInicial = True
                    Finally
                        cnBase.Close()
                    End Try
                    cnBase = Nothing
                End If
            End If

            Muestrate()
        Catch ex As Exception
            ConfigFile.EscribirLog(DirLog, "-ERROR EN ACTIVATE FORM-", 1)
            ConfigFile.EscribirLog(DirLog, ex.Message, 1)
            ConfigFile.EscribirLog(DirLog, "+*+*+*+*+*+*+*+*+*+*+*+*+*+", 1)
            ConfigFile = Nothing
        End Try
    End Sub
    Private Sub ni_Ok_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ni_Ok.MouseDown
        ' Only the left button starts a marking; other buttons are ignored.
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            Me.Apagate()
            InicioForm(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Restarts the countdown that hides the display by moving Fecha_Activacion to now; the timer
    ''' ticks every second and compares against that time. An automatic activation only restarts the
    ''' countdown, while any other also shows the form.
    ''' </summary>
    Private Sub control_ActivacionDisplay(Optional ByVal Es_Automatica As Boolean = False)
        If IsNothing(timer_Activacion) Then
            ' timer_Activacion is hooked by Handles, so assigning a new timer to it wires up the
            ' Elapsed handler as well.
            timer_Activacion = New Timers.Timer(1000) With {.SynchronizingObject = Me}
        End If

        'Actualiza el tiempo que estubo inactivo el display.
        timer_Activacion.Start()

        'Almacena la fecha en que se recepciona la activacion del display.
        Fecha_Activacion = FechaHoraReal()

        'Si la activacion del display, no es automatica llama a metodo Activa_Form
        If Not Es_Automatica Then
            Call Activate_form()
        End If
    End Sub
    Private Sub timer_Activacion_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles timer_Activacion.Elapsed
        ' The limit is lapso_Activacion until the first timeout, then lapso_Inactividad, since
        ' Control_Activacion is set to True when the display is hidden. The timer is closed and
        ' released, and control_ActivacionDisplay builds a new one the next time.
        If DateDiff(DateInterval.Second, Fecha_Activacion, FechaHoraReal()) >= IIf(Control_Activacion, lapso_Inactividad, lapso_Activacion) Then
            timer_Activacion.Enabled = False
            timer_Activacion.Close()
            timer_Activacion = Nothing
            Apagate()
            Control_Activacion = True
        End If
    End Sub
#End Region
#Region "Modo en Reconocimiento por Rut"

    Private Sub MxFr_Display_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode <> 0 Then
            ' Digits 1 to 4, top row or numpad, press the matching button. This happens only while
            ' the button panel is visible and that button is enabled. KeyPreview brings them here
            ' also when a button kept the focus after a click.
            If (e.KeyCode = Keys.NumPad1 Or e.KeyCode = Keys.D1) And Me.btnEntrada.Enabled And Me.PnlBtn.Visible Then btnEntrada_Click(sender, e)
            If (e.KeyCode = Keys.NumPad2 Or e.KeyCode = Keys.D2) And Me.BtnSalColacion.Enabled And Me.PnlBtn.Visible Then BtnSalColacion_Click(sender, e)
            If (e.KeyCode = Keys.NumPad3 Or e.KeyCode = Keys.D3) And Me.BtnEntColacion.Enabled And Me.PnlBtn.Visible Then BtnEntColacion_Click(sender, e)
            If (e.KeyCode = Keys.NumPad4 Or e.KeyCode = Keys.D4) And Me.BtnSalida.Enabled And Me.PnlBtn.Visible Then BtnSalida_Click(sender, e)
        End If
    End Sub

    Private Sub Muestrate_ModoNormal()
        TimerHora.Enabled = True
        ActualizaHoraDisplay()
        Me.Opacity = 1
        Me.Activate()
        Me.TopMost = True
    End Sub
    ''' <summary>
    ''' Leaves key-marking mode: the key timer stops and FlagMarcaRut is cleared, so later markings
    ''' are no longer tied to a person picked by key.
    ''' </summary>
    Public Sub Deshabilita_ModoClave()
        TimerControlClave.Enabled = False
        TimerControlClave.Stop()
        FlagMarcaRut = False
    End Sub
    Private Sub TimerControlClave_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles TimerControlClave.Elapsed
        ' Once Lapso_ActivoClave seconds have passed since FechaHoraActivado, key mode ends and
        ' the display is hidden.
        If DateDiff(DateInterval.Second, FechaHoraActivado, FechaHoraReal()) >= Lapso_ActivoClave Then
            Deshabilita_ModoClave()
            Apagate()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Opens the key-marking dialog modally with its own connection. When it returns a nonzero
    ''' Id_Persona, the display is shown in key mode, the key timer starts, the activation countdown
    ''' restarts from now and the initial block is loaded for that person. The connection and dialog
    ''' are disposed on both outcomes; if the dialog already exists, it is only brought to the
    ''' front.
    ''' </summary>
    Private Sub mnuMarcacionClave_Click(sender As Object, e As EventArgs) Handles mnuMarcacionClave.Click
        Me.FlagMarcaRut = False
        Apagate()
        If IsNothing(obx_FrmMarcacion) Then
            Dim cnx_SQL As OleDb.OleDbConnection
            cnx_SQL = New OleDb.OleDbConnection(strCon)
            cnx_SQL.Open()
            obx_FrmMarcacion = New MxFr_MarcacionClave()
            obx_FrmMarcacion.cnx_SQL = cnx_SQL
            obx_FrmMarcacion.ShowDialog()

            If obx_FrmMarcacion.Id_Persona <> 0 Then
                Me.FlagMarcaRut = True
                Me.Muestrate_ModoNormal()
                TimerControlClave.Enabled = True
                TimerControlClave.Start()
                If IsNothing(timer_Activacion) Then
                    timer_Activacion = New Timers.Timer(1000) With {.SynchronizingObject = Me}
                End If
                Fecha_Activacion = FechaHoraReal()

                'Cargar Form con datos del bloque de inicio.
                Bloque_Inicial(cnx_SQL, Me.FlagMarcaRut, obx_FrmMarcacion.Id_Persona)
            End If
            cnx_SQL.Dispose()
            cnx_SQL = Nothing
            obx_FrmMarcacion.Dispose()
            obx_FrmMarcacion = Nothing
        Else
            obx_FrmMarcacion.TopMost = True
        End If
    End Sub
End Class
