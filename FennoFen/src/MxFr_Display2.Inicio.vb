Imports ZalveNor
Imports MxUpdateBioSign
Imports System.Data.OleDb
Imports System.Threading

Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form

#Region " Código generado por el Diseñador de Windows Forms "


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MxFr_Display2))
        Me.btnEntrada = New System.Windows.Forms.Button
        Me.BtnSalColacion = New System.Windows.Forms.Button
        Me.BtnEntColacion = New System.Windows.Forms.Button
        Me.BtnSalida = New System.Windows.Forms.Button
        Me.lblNTurno = New System.Windows.Forms.Label
        Me.lblPersona = New System.Windows.Forms.Label
        Me.tmrIngreso = New System.Windows.Forms.Timer(Me.components)
        Me.LblMensaje = New System.Windows.Forms.Label
        Me.PnlBtn = New System.Windows.Forms.Panel
        Me.pnlMsg = New System.Windows.Forms.Panel
        Me.lblHora = New System.Windows.Forms.Label
        Me.lblNPersona = New System.Windows.Forms.Label
        Me.lblTurno = New System.Windows.Forms.Label
        Me.ni_Ok = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.MenuApp = New System.Windows.Forms.ContextMenu
        Me.mnuInicioMarca = New System.Windows.Forms.MenuItem
        Me.mnuMarcacionesDia = New System.Windows.Forms.MenuItem
        Me.mnuRepararBD = New System.Windows.Forms.MenuItem
        Me.mnuForzeSin = New System.Windows.Forms.MenuItem
        Me.mnuSelecImpresora = New System.Windows.Forms.MenuItem
        Me.mnuRepararBD2 = New System.Windows.Forms.MenuItem
        Me.mnuMarcacionClave = New System.Windows.Forms.MenuItem
        Me.mnuIdentidad = New System.Windows.Forms.MenuItem
        Me.mnuAcerca = New System.Windows.Forms.MenuItem
        Me.mnuSalir = New System.Windows.Forms.MenuItem
        Me.ptbApagate = New System.Windows.Forms.PictureBox
        Me.IconosBarraTareas = New System.Windows.Forms.ImageList(Me.components)
        Me.ni_Error = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ni_Licencia = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ImgLitBotones = New System.Windows.Forms.ImageList(Me.components)
        Me.ni_conexion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.CtmMenuError = New System.Windows.Forms.ContextMenu
        Me.mnitmSalir = New System.Windows.Forms.MenuItem
        Me.Ico_Actualizacion = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Ico_Sincro = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ImgListSincro = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgListPcs = New System.Windows.Forms.ImageList(Me.components)
        Me.PnlBtn.SuspendLayout()
        Me.pnlMsg.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnEntrada
        '
        Me.btnEntrada.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnEntrada.Enabled = False
        Me.btnEntrada.Image = CType(resources.GetObject("btnEntrada.Image"), System.Drawing.Image)
        Me.btnEntrada.Location = New System.Drawing.Point(16, 16)
        Me.btnEntrada.Name = "btnEntrada"
        Me.btnEntrada.Size = New System.Drawing.Size(112, 112)
        Me.btnEntrada.TabIndex = 0
        '
        'BtnSalColacion
        '
        Me.BtnSalColacion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSalColacion.Enabled = False
        Me.BtnSalColacion.Image = CType(resources.GetObject("BtnSalColacion.Image"), System.Drawing.Image)
        Me.BtnSalColacion.Location = New System.Drawing.Point(144, 16)
        Me.BtnSalColacion.Name = "BtnSalColacion"
        Me.BtnSalColacion.Size = New System.Drawing.Size(110, 110)
        Me.BtnSalColacion.TabIndex = 1
        '
        'BtnEntColacion
        '
        Me.BtnEntColacion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnEntColacion.Enabled = False
        Me.BtnEntColacion.Image = CType(resources.GetObject("BtnEntColacion.Image"), System.Drawing.Image)
        Me.BtnEntColacion.Location = New System.Drawing.Point(272, 16)
        Me.BtnEntColacion.Name = "BtnEntColacion"
        Me.BtnEntColacion.Size = New System.Drawing.Size(110, 110)
        Me.BtnEntColacion.TabIndex = 2
        '
        'BtnSalida
        '
        Me.BtnSalida.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnSalida.Enabled = False
        Me.BtnSalida.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSalida.Image = CType(resources.GetObject("BtnSalida.Image"), System.Drawing.Image)
        Me.BtnSalida.Location = New System.Drawing.Point(408, 16)
        Me.BtnSalida.Name = "BtnSalida"
        Me.BtnSalida.Size = New System.Drawing.Size(110, 110)
        Me.BtnSalida.TabIndex = 3
        '
        'lblNTurno
        '
        Me.lblNTurno.BackColor = System.Drawing.Color.Transparent
        Me.lblNTurno.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNTurno.Location = New System.Drawing.Point(24, 93)
        Me.lblNTurno.Name = "lblNTurno"
        Me.lblNTurno.Size = New System.Drawing.Size(56, 16)
        Me.lblNTurno.TabIndex = 4
        Me.lblNTurno.Text = "Turno:"
        '
        'lblPersona
        '
        Me.lblPersona.BackColor = System.Drawing.Color.Transparent
        Me.lblPersona.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPersona.Location = New System.Drawing.Point(88, 72)
        Me.lblPersona.Name = "lblPersona"
        Me.lblPersona.Size = New System.Drawing.Size(456, 16)
        Me.lblPersona.TabIndex = 5
        Me.lblPersona.Text = "Nombre de Empleado"
        '
        'tmrIngreso
        '
        Me.tmrIngreso.Interval = 30000
        '
        'LblMensaje
        '
        Me.LblMensaje.Font = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMensaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.LblMensaje.Location = New System.Drawing.Point(8, 16)
        Me.LblMensaje.Name = "LblMensaje"
        Me.LblMensaje.Size = New System.Drawing.Size(520, 136)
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
        Me.PnlBtn.Location = New System.Drawing.Point(16, 200)
        Me.PnlBtn.Name = "PnlBtn"
        Me.PnlBtn.Size = New System.Drawing.Size(536, 144)
        Me.PnlBtn.TabIndex = 9
        '
        'pnlMsg
        '
        Me.pnlMsg.BackColor = System.Drawing.Color.Transparent
        Me.pnlMsg.Controls.Add(Me.LblMensaje)
        Me.pnlMsg.Location = New System.Drawing.Point(16, 352)
        Me.pnlMsg.Name = "pnlMsg"
        Me.pnlMsg.Size = New System.Drawing.Size(536, 144)
        Me.pnlMsg.TabIndex = 10
        '
        'lblHora
        '
        Me.lblHora.BackColor = System.Drawing.Color.Transparent
        Me.lblHora.Font = New System.Drawing.Font("Tahoma", 28.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHora.Location = New System.Drawing.Point(16, 126)
        Me.lblHora.Name = "lblHora"
        Me.lblHora.Size = New System.Drawing.Size(536, 56)
        Me.lblHora.TabIndex = 11
        Me.lblHora.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblNPersona
        '
        Me.lblNPersona.BackColor = System.Drawing.Color.Transparent
        Me.lblNPersona.Font = New System.Drawing.Font("Tahoma", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNPersona.Location = New System.Drawing.Point(24, 72)
        Me.lblNPersona.Name = "lblNPersona"
        Me.lblNPersona.Size = New System.Drawing.Size(65, 16)
        Me.lblNPersona.TabIndex = 12
        Me.lblNPersona.Text = "Nombre:"
        '
        'lblTurno
        '
        Me.lblTurno.BackColor = System.Drawing.Color.Transparent
        Me.lblTurno.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTurno.Location = New System.Drawing.Point(88, 93)
        Me.lblTurno.Name = "lblTurno"
        Me.lblTurno.Size = New System.Drawing.Size(448, 16)
        Me.lblTurno.TabIndex = 13
        Me.lblTurno.Text = "Nombre del Turno"
        '
        'ni_Ok
        '
        Me.ni_Ok.ContextMenu = Me.MenuApp
        Me.ni_Ok.Icon = CType(resources.GetObject("ni_Ok.Icon"), System.Drawing.Icon)
        Me.ni_Ok.Text = "BioSign OK"
        '
        'MenuApp
        '
        Me.MenuApp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInicioMarca, Me.mnuMarcacionesDia, Me.mnuRepararBD, Me.mnuForzeSin, Me.mnuSelecImpresora, Me.mnuIdentidad, Me.mnuRepararBD2, Me.mnuAcerca, Me.mnuSalir, Me.mnuMarcacionClave})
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
        'mnuRepararBD
        '
        Me.mnuRepararBD.Index = 2
        Me.mnuRepararBD.Text = "Reparar Base Datos"
        '
        'mnuForzeSin
        '
        Me.mnuForzeSin.Index = 3
        Me.mnuForzeSin.Text = "Forzar Sincronización"
        '
        'mnuSelecImpresora
        '
        Me.mnuSelecImpresora.Index = 4
        Me.mnuSelecImpresora.Text = "Tickets"
        '
        'mnuRepararBD2
        '
        Me.mnuRepararBD2.Index = 6
        Me.mnuRepararBD2.Text = "Reparar Base Datos"
        Me.mnuMarcacionClave.Text = "Marcación con Clave"
        '
        'mnuIdentidad
        '
        Me.mnuIdentidad.Index = 5
        Me.mnuIdentidad.Text = "Verificación "
        '
        'mnuAcerca
        '
        Me.mnuAcerca.Index = 7
        Me.mnuAcerca.Text = "Acerca de..."
        '
        'mnuSalir
        '
        Me.mnuSalir.Index = 8
        Me.mnuSalir.Text = "Salir"
        '
        'ptbApagate
        '
        Me.ptbApagate.BackColor = System.Drawing.Color.Transparent
        Me.ptbApagate.Image = CType(resources.GetObject("ptbApagate.Image"), System.Drawing.Image)
        Me.ptbApagate.Location = New System.Drawing.Point(528, 24)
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
        Me.ImgLitBotones.ImageSize = New System.Drawing.Size(110, 110)
        Me.ImgLitBotones.ImageStream = CType(resources.GetObject("ImgLitBotones.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLitBotones.TransparentColor = System.Drawing.Color.Transparent
        '
        'ni_conexion
        '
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
        'ImgListSincro
        '
        Me.ImgListSincro.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgListSincro.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgListSincro.ImageStream = CType(resources.GetObject("ImgListSincro.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListSincro.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImgListPcs
        '
        Me.ImgListPcs.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImgListPcs.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgListPcs.ImageStream = CType(resources.GetObject("ImgListPcs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgListPcs.TransparentColor = System.Drawing.Color.Transparent
        '
        'MxFr_Display2
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(570, 352)
        Me.ControlBox = False
        Me.Controls.Add(Me.ptbApagate)
        Me.Controls.Add(Me.lblTurno)
        Me.Controls.Add(Me.lblNPersona)
        Me.Controls.Add(Me.lblHora)
        Me.Controls.Add(Me.pnlMsg)
        Me.Controls.Add(Me.PnlBtn)
        Me.Controls.Add(Me.lblPersona)
        Me.Controls.Add(Me.lblNTurno)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MxFr_Display2"
        Me.ShowInTaskbar = False
        Me.Text = "Display de Marcacion"
        Me.PnlBtn.ResumeLayout(False)
        Me.pnlMsg.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region "Declaraciones"

    Private WithEvents timer_Activacion As System.Timers.Timer

#End Region

    Private Sub MxFr_Display_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' The designer sets this icon visible, so it is hidden again on every load.
            Ico_Actualizacion.Visible = False
            Apagate()
            ' Declared WithEvents so a handler can attach to its Elapsed event with Handles. In
            ' this class it is only stopped, after a retry, and it may still be Nothing at that
            ' point.
            InicioForm(sender, e)

        Catch ex As Exception
            ' Any load failure shows only this fixed code, and the exception detail is dropped.
            MessageBox.Show(" Error 9956 D1")
        End Try
    End Sub

    ''' <summary>
    ''' The first call only sets SemaforoInicial and shows ni_Ok. The fingerprint dialog opens only
    ''' on a later call that finds SemaforoInicial True and no frmIngresaRut held.
    ''' </summary>
    Private Function InicioForm(ByVal sender As Object, ByVal e As System.EventArgs) As Object

        Apagate()

        ' SemaforoInicial separates the first call, which goes to the Else branch and sets it,
        ' from every later call.
        If SemaforoInicial = True Then


            ' While frmIngresaRut stays assigned, the dialog is not opened again. Cases 0, 1 and 2
            ' clear it; case 3 leaves it set.
            If IsNothing(frmIngresaRut) Then

                ni_Ok.Visible = False

                ' One AutentiaClass instance is created once and handed to every dialog attempt.
                If IsNothing(pAutentia) Then
                    pAutentia = New AutentiaClass
                End If

                frmIngresaRut = New MxFr_IngresaRut

                ' The dialog gets the shared instance instead of building its own.
                frmIngresaRut.pAutentia2 = pAutentia
                ' ShowDialog blocks until the dialog closes. ni_Ok stays hidden for that whole
                ' time.
                frmIngresaRut.ShowDialog()

                ni_Ok.Visible = True

                ' bEstadoVentana is read after the dialog has closed but before Close and Nothing,
                ' so the form object must still be held here. A value outside 0 to 3 leaves
                ' BandaSangre unchanged and the form still assigned.
                Select Case frmIngresaRut.bEstadoVentana

                    Case 0 ' Capta CIS o huella en base 

                        ' Case 0 is the only branch that sets BandaSangre True and clears
                        ' Activo_BloqueInicial.
                        BandaSangre = True
                        Activo_BloqueInicial = False
                        frmIngresaRut.Close()
                        frmIngresaRut = Nothing

                        Muestrate()
                        ' The display is shown first and then control_ActivacionDisplay is called
                        ' with False.
                        control_ActivacionDisplay(False)

                    Case 1 'Reintentar ingreso de huella

                        BandaSangre = False
                        frmIngresaRut.Close()
                        frmIngresaRut = Nothing

                        ' Load runs InicioForm again, which shows the dialog anew inside this
                        ' call. timer_Activacion is stopped only after that nested attempt
                        ' returns, so each retry adds one level of nesting.
                        MxFr_Display_Load(sender, e)
                        If Not IsNothing(timer_Activacion) Then
                            timer_Activacion.Stop()
                        End If

                    ' Case 2 does the same cleanup as case 1 but does not retry. The call returns
                    ' with the dialog closed.
                    Case 2

                        BandaSangre = False
                        frmIngresaRut.Close()
                        frmIngresaRut = Nothing

                    ' frmIngresaRut is neither closed nor cleared here, so later calls skip the
                    ' dialog while it stays assigned.
                    Case 3 'Poner banda sangre False

                        BandaSangre = False

                End Select

            End If

        Else

            SemaforoInicial = True

            ni_Ok.Visible = True

        End If

    End Function


#Region "Actualización"

    Public Sub ValidaVersion()

        ' NumPunto and PassCliente go both to the constructor and to validar_VersionServer.
        Dim oAct = New MxFc_Update(NumPunto, PassCliente)

        oAct.validar_VersionServer(FileConf, NumPunto, PassCliente, VersionSW, TamañoBD)
        oAct = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Tries each configured host in order and stops at the first call that does not throw. If
    ''' every host fails, RegistroDownload stays Nothing and the local database is left untouched.
    ''' </summary>
    Public Sub TrabajaRegistroServidor(ByRef cnbase As OleDb.OleDbConnection, ByRef ObjPer As MxCL_Personal)


        ' Each iteration sets flag_entro on both the success path and the failure path. A True
        ' value ends the loop.
        Dim flag_entro As Boolean = False
        ' RegistroDownload starts as Nothing. A host whose download or decompression throws leaves
        ' it unchanged.
        Dim RegistroDownload As DataSet

        Dim dtRegistroRecuperado As New DataTable
        Dim ds_Download As New DataSet

        Dim WSRegEv_a As New MxWs_Biox.wsMxBiox_20

        Dim ConfXML As New MxStdBioSign.MxCL_ConfXML(FileConf)

        Dim Aux_String As String

        Dim Aux_Exception As Exception

        '' obtengo los registros desde el servidor
        For Each Aux_String In ConfXML.HttpColeccion

            Try

                WSRegEv_a.Url = "http://" + Aux_String + URLFechas2

                'verifica si la tabla no está vacía 
                RegistroDownload = MxStdBioSign.MxCL_Compresion.DecompressDataSet(WSRegEv_a.MxBioSign_BajaRegistro(ObjPer.IdPersonal, ObjPer.idSucursal, ObjPer.IdCliente, NumPunto, PassCliente))

                If Not IsNothing(RegistroDownload) Then

                    ' FlagForzarUp is True only when a host answered with a non-null dataset. A
                    ' failed call or an empty answer leaves it False.
                    FlagForzarUp = True

                Else

                    FlagForzarUp = False

                End If

                flag_entro = True

            Catch ex As Exception
                ' Only the most recent failure is kept, because each host that throws overwrites
                ' the previous exception.
                Aux_Exception = ex
                flag_entro = False
                FlagForzarUp = False

            End Try

            ' A host that answers with Nothing still counts as reached and ends the loop. Later
            ' hosts are then not tried, and the local table is not updated.
            If flag_entro = True Then

                Exit For

            End If

        Next

        '' actualiza en la base local
        If Not IsNothing(RegistroDownload) Then

            ' Only the first table of the downloaded dataset is used.
            Dim temp As DataTable = RegistroDownload.Tables(0)

            ' ID_SERVIDOR is passed as the key column for MX13_REG_EVENTO.
            MxSincronizacion.MxFc_Funciones.Actualiza_TablaBD(temp, "MX13_REG_EVENTO", "ID_SERVIDOR", cnbase)

        End If

    End Sub

End Class
