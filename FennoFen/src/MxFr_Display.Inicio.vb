Option Strict Off
Option Explicit On 

Imports System.Data
Imports System.Data.SqlClient
Imports MxSincronizacion.MxFc_Funciones
Imports System.Data.OleDb
Imports System.Threading
Imports System.Web.Mail
Imports MxUpdateBioSign.MxFC_WebUpdate
Imports MxStdBioSign
Imports ZalveNor

Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "

    'Requerido por el Diseñador de Windows Forms

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_Display))
        Me.btnEntrada = New System.Windows.Forms.Button()
        Me.BtnSalColacion = New System.Windows.Forms.Button()
        Me.BtnEntColacion = New System.Windows.Forms.Button()
        Me.BtnSalida = New System.Windows.Forms.Button()
        Me.lblNTurno = New System.Windows.Forms.Label()
        Me.lblPersona = New System.Windows.Forms.Label()
        Me.tmrIngreso = New System.Windows.Forms.Timer(Me.components)
        Me.LblMensaje = New System.Windows.Forms.Label()
        Me.PnlBtn = New System.Windows.Forms.Panel()
        Me.lblHora = New System.Windows.Forms.Label()
        Me.pnlMsg = New System.Windows.Forms.Panel()
        Me.lblNPersona = New System.Windows.Forms.Label()
        Me.lblTurno = New System.Windows.Forms.Label()
        Me.ni_Ok = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuApp = New System.Windows.Forms.ContextMenu()
        Me.mnuInicioMarca = New System.Windows.Forms.MenuItem()
        Me.mnuMarcacionesDia = New System.Windows.Forms.MenuItem()
        Me.mnuForzeSin = New System.Windows.Forms.MenuItem()
        Me.mnuSelecImpresora = New System.Windows.Forms.MenuItem()
        Me.mnuIdentidad = New System.Windows.Forms.MenuItem()
        Me.mnuRepararBD2 = New System.Windows.Forms.MenuItem()
        Me.mnuMarcacionClave = New System.Windows.Forms.MenuItem()
        Me.mnuAcerca = New System.Windows.Forms.MenuItem()
        Me.mnuSalir = New System.Windows.Forms.MenuItem()
        Me.mnuRepararBD = New System.Windows.Forms.MenuItem()
        Me.ptbApagate = New System.Windows.Forms.PictureBox()
        Me.IconosBarraTareas = New System.Windows.Forms.ImageList(Me.components)
        Me.ni_Error = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ni_Licencia = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ImgLitBotones = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgListPcs = New System.Windows.Forms.ImageList(Me.components)
        Me.ni_conexion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.CtmMenuError = New System.Windows.Forms.ContextMenu()
        Me.mnitmSalir = New System.Windows.Forms.MenuItem()
        Me.ImgListBotons = New System.Windows.Forms.ImageList(Me.components)
        Me.Ico_Actualizacion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Ico_Sincro = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.PnlBtn.SuspendLayout()
        Me.pnlMsg.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEntrada
        '
        Me.btnEntrada.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnEntrada.Enabled = False
        Me.btnEntrada.Image = CType(resources.GetObject("btnEntrada.Image"), System.Drawing.Image)
        Me.btnEntrada.Location = New System.Drawing.Point(8, 8)
        Me.btnEntrada.Name = "btnEntrada"
        Me.btnEntrada.Size = New System.Drawing.Size(155, 155)
        Me.btnEntrada.TabIndex = 0
        '
        'BtnSalColacion
        '
        Me.BtnSalColacion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSalColacion.Enabled = False
        Me.BtnSalColacion.Image = CType(resources.GetObject("BtnSalColacion.Image"), System.Drawing.Image)
        Me.BtnSalColacion.Location = New System.Drawing.Point(184, 8)
        Me.BtnSalColacion.Name = "BtnSalColacion"
        Me.BtnSalColacion.Size = New System.Drawing.Size(155, 155)
        Me.BtnSalColacion.TabIndex = 1
        '
        'BtnEntColacion
        '
        Me.BtnEntColacion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnEntColacion.Enabled = False
        Me.BtnEntColacion.Image = CType(resources.GetObject("BtnEntColacion.Image"), System.Drawing.Image)
        Me.BtnEntColacion.Location = New System.Drawing.Point(360, 8)
        Me.BtnEntColacion.Name = "BtnEntColacion"
        Me.BtnEntColacion.Size = New System.Drawing.Size(155, 155)
        Me.BtnEntColacion.TabIndex = 2
        '
        'BtnSalida
        '
        Me.BtnSalida.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSalida.Enabled = False
        Me.BtnSalida.Image = CType(resources.GetObject("BtnSalida.Image"), System.Drawing.Image)
        Me.BtnSalida.Location = New System.Drawing.Point(536, 8)
        Me.BtnSalida.Name = "BtnSalida"
        Me.BtnSalida.Size = New System.Drawing.Size(155, 155)
        Me.BtnSalida.TabIndex = 3
        '
        'lblNTurno
        '
        Me.lblNTurno.BackColor = System.Drawing.Color.Transparent
        Me.lblNTurno.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNTurno.Location = New System.Drawing.Point(32, 128)
        Me.lblNTurno.Name = "lblNTurno"
        Me.lblNTurno.Size = New System.Drawing.Size(104, 24)
        Me.lblNTurno.TabIndex = 4
        Me.lblNTurno.Text = "Turno:"
        '
        'lblPersona
        '
        Me.lblPersona.BackColor = System.Drawing.Color.Transparent
        Me.lblPersona.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPersona.Location = New System.Drawing.Point(128, 102)
        Me.lblPersona.Name = "lblPersona"
        Me.lblPersona.Size = New System.Drawing.Size(648, 24)
        Me.lblPersona.TabIndex = 5
        Me.lblPersona.Text = "Nombre de Empleado"
        '
        'tmrIngreso
        '
        Me.tmrIngreso.Interval = 30000
        '
        'LblMensaje
        '
        Me.LblMensaje.Font = New System.Drawing.Font("Arial", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblMensaje.Location = New System.Drawing.Point(16, 16)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Size = New System.Drawing.Size(672, 136)
        Me.LblMensaje.TabIndex = 7
        Me.LblMensaje.Text = "ACA VA EL MENSAJE"
        Me.LblMensaje.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PnlBtn
        '
        Me.PnlBtn.BackColor = System.Drawing.Color.Transparent
        Me.PnlBtn.Controls.Add(Me.btnEntrada)
        Me.PnlBtn.Controls.Add(Me.BtnSalColacion)
        Me.PnlBtn.Controls.Add(Me.BtnEntColacion)
        Me.PnlBtn.Controls.Add(Me.BtnSalida)
        Me.PnlBtn.Location = New System.Drawing.Point(48, 296)
        Me.PnlBtn.Name = "PnlBtn"
        Me.PnlBtn.Size = New System.Drawing.Size(704, 168)
        Me.PnlBtn.TabIndex = 9
        '
        'lblHora
        '
        Me.lblHora.BackColor = System.Drawing.Color.Transparent
        Me.lblHora.Font = New System.Drawing.Font("Tahoma", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHora.Location = New System.Drawing.Point(24, 176)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(752, 88)
        Me.lblHora.TabIndex = 11
        Me.lblHora.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlMsg
        '
        Me.pnlMsg.BackColor = System.Drawing.Color.Transparent
        Me.pnlMsg.Controls.Add(Me.LblMensaje)
        Me.pnlMsg.Location = New System.Drawing.Point(48, 472)
        Me.pnlMsg.Name = "pnlMsg"
        Me.pnlMsg.Size = New System.Drawing.Size(704, 168)
        Me.pnlMsg.TabIndex = 10
        '
        'lblNPersona
        '
        Me.lblNPersona.BackColor = System.Drawing.Color.Transparent
        Me.lblNPersona.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNPersona.Location = New System.Drawing.Point(32, 102)
        Me.lblNPersona.Name = "lblNPersona"
        Me.lblNPersona.Size = New System.Drawing.Size(96, 24)
        Me.lblNPersona.TabIndex = 12
        Me.lblNPersona.Text = "Nombre:"
        '
        'lblTurno
        '
        Me.lblTurno.BackColor = System.Drawing.Color.Transparent
        Me.lblTurno.Font = New System.Drawing.Font("Tahoma", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTurno.Location = New System.Drawing.Point(128, 130)
        Me.lblTurno.Name = "lblTurno"
        Me.lblTurno.Size = New System.Drawing.Size(648, 24)
        Me.lblTurno.TabIndex = 13
        Me.lblTurno.Text = "Nombre del Turno"
        '
        'ni_Ok
        '
        Me.ni_Ok.ContextMenu = Me.MenuApp
        Me.ni_Ok.Icon = CType(resources.GetObject("ni_Ok.Icon"), System.Drawing.Icon)
        Me.ni_Ok.Text = "BioSign"
        '
        'MenuApp
        '
        Me.MenuApp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInicioMarca, Me.mnuMarcacionesDia, Me.mnuForzeSin, Me.mnuSelecImpresora, Me.mnuIdentidad, Me.mnuRepararBD2, Me.mnuAcerca, Me.mnuSalir, Me.mnuMarcacionClave})
        '
        'mnuInicioMarca
        '
        Me.mnuInicioMarca.Index = 0
        Me.mnuInicioMarca.Text = "Inicio"
        '
        'mnuMarcacionesDia
        '
        Me.mnuMarcacionesDia.Index = 1
        Me.mnuMarcacionesDia.Text = "Marcaciones Diarias"
        '
        'mnuForzeSin
        '
        Me.mnuForzeSin.Index = 2
        Me.mnuForzeSin.Text = "Forzar Sincronización"
        '
        'mnuSelecImpresora
        '
        Me.mnuSelecImpresora.Index = 3
        Me.mnuSelecImpresora.Text = "Tickets"
        '
        'mnuIdentidad
        '
        Me.mnuIdentidad.Index = 4
        Me.mnuIdentidad.Text = "Verificación "
        '
        'mnuRepararBD2
        '
        Me.mnuRepararBD2.Index = 5
        Me.mnuRepararBD2.Text = "Reparar Base de Datos"
        Me.mnuMarcacionClave.Text = "Marcación con Clave"
        '
        'mnuAcerca
        '
        Me.mnuAcerca.Index = 6
        Me.mnuAcerca.Text = "Acerca de..."
        '
        'mnuSalir
        '
        Me.mnuSalir.Index = 7
        Me.mnuSalir.Text = "Salir"
        '
        'ptbApagate
        '
        Me.ptbApagate.BackColor = System.Drawing.Color.Transparent
        Me.ptbApagate.Image = CType(resources.GetObject("ptbApagate.Image"), System.Drawing.Image)
        Me.ptbApagate.Location = New System.Drawing.Point(744, 24)
        Me.ptbApagate.Name = "ptbApagate"
        Me.ptbApagate.Size = New System.Drawing.Size(24, 32)
        Me.ptbApagate.TabIndex = 19
        Me.ptbApagate.TabStop = False
        '
        'IconosBarraTareas
        '
        Me.IconosBarraTareas.ImageSize = New System.Drawing.Size(16, 16)
        Me.IconosBarraTareas.ImageStream = CType(resources.GetObject("IconosBarraTareas.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IconosBarraTareas.TransparentColor = System.Drawing.Color.Transparent
        '
        'ni_Error
        '
        Me.ni_Error.ContextMenu = Me.MenuApp
        Me.ni_Error.Icon = CType(resources.GetObject("ni_Error.Icon"), System.Drawing.Icon)
        Me.ni_Error.Text = "Lector no conectado"
        '
        'ni_Licencia
        '
        Me.ni_Licencia.ContextMenu = Me.MenuApp
        Me.ni_Licencia.Icon = CType(resources.GetObject("ni_Licencia.Icon"), System.Drawing.Icon)
        Me.ni_Licencia.Text = "Licencia no Valida"
        '
        'ImgLitBotones
        '
        Me.ImgLitBotones.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgLitBotones.ImageSize = New System.Drawing.Size(155, 155)
        Me.ImgLitBotones.ImageStream = CType(resources.GetObject("ImgLitBotones.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLitBotones.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImgListPcs
        '
        Me.ImgListPcs.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgListPcs.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgListPcs.ImageStream = CType(resources.GetObject("ImgListPcs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListPcs.TransparentColor = System.Drawing.Color.Transparent
        '
        'ni_conexion
        '
        Me.ni_conexion.ContextMenu = Me.CtmMenuError
        Me.ni_conexion.Icon = CType(resources.GetObject("ni_conexion.Icon"), System.Drawing.Icon)
        Me.ni_conexion.Text = "BioSign Buscando Conexión"
        '
        'CtmMenuError
        '
        Me.CtmMenuError.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnitmSalir})
        '
        'mnitmSalir
        '
        Me.mnitmSalir.Index = 0
        Me.mnitmSalir.Text = "Salir"
        '
        'ImgListBotons
        '
        Me.ImgListBotons.ImageSize = New System.Drawing.Size(136, 43)
        Me.ImgListBotons.ImageStream = CType(resources.GetObject("ImgListBotons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListBotons.TransparentColor = System.Drawing.Color.Transparent
        '
        'Ico_Actualizacion
        '
        Me.Ico_Actualizacion.Icon = CType(resources.GetObject("Ico_Actualizacion.Icon"), System.Drawing.Icon)
        Me.Ico_Actualizacion.Text = "Actualización BioSign Disponible"
        Me.Ico_Actualizacion.Visible = True
        '
        'Ico_Sincro
        '
        Me.Ico_Sincro.ContextMenu = Me.MenuApp
        Me.Ico_Sincro.Icon = CType(resources.GetObject("Ico_Sincro.Icon"), System.Drawing.Icon)
        Me.Ico_Sincro.Text = "Sincronizando Base de Datos BioSign"
        '
        'MxFr_Display
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(800, 488)
        Me.ControlBox = False
        Me.Controls.Add(Me.ptbApagate)
        Me.Controls.Add(Me.lblTurno)
        Me.Controls.Add(Me.lblNPersona)
        Me.Controls.Add(Me.pnlMsg)
        Me.Controls.Add(Me.PnlBtn)
        Me.Controls.Add(Me.lblPersona)
        Me.Controls.Add(Me.lblNTurno)
        Me.Controls.Add(Me.lblHora)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MxFr_Display"
        Me.ShowInTaskbar = False
        Me.Text = "Display de Marcacion"
        Me.PnlBtn.ResumeLayout(False)
        Me.pnlMsg.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

    ''' <summary>
    ''' Only ever stopped in this form, after a failed verification retry. It can still be Nothing
    ''' at that point, so that stop checks for it first.
    ''' </summary>
    Private WithEvents timer_Activacion As System.Timers.Timer

    Private Sub MxFr_Display_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any startup failure, including one from a retried verification, ends with this fixed
        ' message and is not rethrown.
        Try
            ' The designer makes the update icon visible, so it is hidden before any other startup
            ' work runs.
            Me.Ico_Actualizacion.Visible = False
            ' InicioForm calls Apagate again as its first step, so each Load runs it twice.
            Apagate()
            InicioForm(sender, e)
        Catch ex As Exception
            MessageBox.Show(" Error 9956 D1")
        End Try
    End Sub

    ''' <summary>
    ''' The first call only sets SemaforoInicial and shows the tray icon. The verification dialog
    ''' opens on later calls, and only while frmIngresaRut is Nothing.
    ''' </summary>
    Private Function InicioForm(ByVal sender As Object, ByVal e As System.EventArgs)

        Apagate()

        If SemaforoInicial = True Then
            If IsNothing(frmIngresaRut) Then
                ' The OK tray icon is hidden while the modal dialog is open and shown again once
                ' it returns.
                Me.ni_Ok.Visible = False

                'implementamo el biometric usb de autentia32 en una unica instancia
                'de la clase contenedora que maneja el driver
                If IsNothing(pAutentia) Then

                    ' Created once and kept across calls. Every new verification dialog is handed
                    ' this same instance through pAutentia2, so retries reuse it instead of
                    ' building another.
                    pAutentia = New ZalveNor.AutentiaClass

                End If
                frmIngresaRut = New MxFr_IngresaRut
                frmIngresaRut.pAutentia2 = pAutentia

                ' ShowDialog blocks until the dialog closes. Only then is bEstadoVentana read to
                ' pick the outcome, and the OK icon is restored whatever that outcome is.
                frmIngresaRut.ShowDialog()
                Me.ni_Ok.Visible = True
                ' A state outside 0 to 3 matches no case. frmIngresaRut then stays assigned and
                ' BandaSangre keeps its earlier value, so later calls skip the dialog just as with
                ' state 3.
                Select Case frmIngresaRut.bEstadoVentana

                    ' Only this state clears Activo_BloqueInicial and shows the display.
                    Case 0 'Estado Normal
                        Mx_Def_Generales.BandaSangre = True
                        Activo_BloqueInicial = False
                        frmIngresaRut.Close()
                        frmIngresaRut = Nothing

                        ' Runs only after frmIngresaRut is closed and cleared, so showing the
                        ' display never happens while the dialog object is still held.
                        Muestrate()
                        control_ActivacionDisplay(False)

                    Case 1 'Estado de Fallo de Verificacion o de Base de Datos
                        Mx_Def_Generales.BandaSangre = False
                        frmIngresaRut.Close()
                        frmIngresaRut = Nothing

                        ' After a failed check, the whole Load runs again, which reopens the
                        ' dialog. Each further failure nests one more call, and timer_Activacion
                        ' is stopped only after the inner attempt returns.
                        MxFr_Display_Load(sender, e)
                        If Not IsNothing(timer_Activacion) Then
                            timer_Activacion.Stop()
                        End If

                    ' The form is released, so a later call can open the dialog again. The display
                    ' is not shown here.
                    Case 2 'Estado de Tiempo Excedido
                        Mx_Def_Generales.BandaSangre = False
                        frmIngresaRut.Close()
                        frmIngresaRut = Nothing

                    ' frmIngresaRut is neither closed nor cleared here, so later calls skip the
                    ' dialog.
                    Case 3 'Estado solo cerrar
                        Mx_Def_Generales.BandaSangre = False
                End Select
            End If
        Else
            SemaforoInicial = True
            Me.ni_Ok.Visible = True

        End If

    End Function

    Public Sub ValidaVersion()

        ' The updater gets the point number and password twice: once to construct it and again
        ' with the config file, the running version and the database size for the server check.
        Dim objupd As New MxUpdateBioSign.MxFc_Update(NumPunto, PassCliente)
        objupd.validar_VersionServer(FileConf, NumPunto, PassCliente, VersionSW, TamañoBD)
        ' Dropping the reference is all the cleanup done here. Nothing is disposed explicitly.
        objupd = Nothing

    End Sub

    ''' <summary>
    ''' Asks each configured server in turn for this person's records and stops at the first one
    ''' whose call completes without an exception. If every server fails, ds_WsRegEvento stays
    ''' Nothing and the local database is left unchanged.
    ''' </summary>
    Public Sub TrabajaRegistroServidor(ByRef cnbase As System.Data.OleDb.OleDbConnection, ByRef ObjPer As MxCL_Personal)

        Dim http As String
        Dim flag_Conexion As Boolean = False
        Dim dt As New DataTable
        Dim ext As System.Exception

        Dim ds_RegEvento As New DataSet
        Dim ds_WsRegEvento As DataSet
        Dim objRegEvn As MxCl_RegEventos
        Dim objWs As New FennoFen.MxWs_Biox.wsMxBiox_20
        ' The server list comes from the config file, and its order is the order in which servers
        ' are tried.
        Dim objConfXML As New MxCL_ConfXML(FileConf)

        For Each http In objConfXML.HttpColeccion

            Try
                objWs.Url = "http://" & http & URLFechas2
                ' The reply is compressed and is decompressed into a DataSet. The request carries
                ' the person's three ids plus this point's number and password.
                ds_WsRegEvento = MxCL_Compresion.DecompressDataSet(objWs.MxBioSign_BajaRegistro(ObjPer.IdPersonal, ObjPer.idSucursal, ObjPer.IdCliente, NumPunto, PassCliente))
                'como esta en tablas, si esta, la elimina de Registro
                If Not ds_WsRegEvento Is Nothing Then
                    ' FlagForzarUp is True only when the server answered with a dataset. A call
                    ' that fails or returns Nothing clears it.
                    Mx_Def_Generales.FlagForzarUp = True
                Else
                    Mx_Def_Generales.FlagForzarUp = False
                End If

                flag_Conexion = True

            Catch exc As System.Exception
                ' A thrown call resets both flags, so the loop moves on to the next server.
                ' FlagForzarUp therefore reflects only the last server tried.
                flag_Conexion = False
                Mx_Def_Generales.FlagForzarUp = False
            End Try
            If flag_Conexion = True Then
                Exit For
            End If
        Next


        ' A server that answered Nothing still ended the loop, so this check is what keeps the
        ' local table untouched in that case.
        If Not ds_WsRegEvento Is Nothing Then
            Dim dt_WsRegEvento As DataTable
            ' Only the first table of the returned dataset is written to MX13_REG_EVENTO, matched
            ' on ID_SERVIDOR.
            dt_WsRegEvento = ds_WsRegEvento.Tables(0)
            ' The caller's connection is passed straight through by reference. Whatever connection
            ' state the caller set up is used for the update.
            Call MxSincronizacion.MxFc_Funciones.Actualiza_TablaBD(dt_WsRegEvento, "MX13_REG_EVENTO", "ID_SERVIDOR", cnbase)
        End If

    End Sub


End Class
