' Declares the state of a Windows Forms display form: its controls, four System.Timers timers,
' working fields for people, shifts and events, and Win32 file-handle functions with their
' constants. The constructor builds the controls and then binds every timer to the form, so each
' Elapsed handler runs on the form's thread instead of a pool thread. Dispose first releases the
' component container and then each tray NotifyIcon by hand. The fields are shared by the class's
' other partial declarations, which hold the event handlers.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Security
Imports System.Windows.Forms
Imports MxUpdateBioSign.Actualiza
Imports MxSincronizacion.Sincroniza
Imports MxSincronizacion.Login
Imports MxSincronizacion.Actualiza
Imports MxSincronizacion.detPersona
Imports MxSincronizacion.wsSincroniza
Imports MxStdBioSign.MxCL_ConfXML

Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Built with the parameterless constructor, so it keeps the default 100 ms interval until
    ''' Interval is assigned; lapso_VerBandera holds 1000 but is not applied here.
    ''' </summary>
    Private WithEvents TmrVerificaBandera As New System.Timers.Timer
    Private WithEvents TimerHora As New System.Timers.Timer(1000)
    ''' <summary>
    ''' 85000 ms is 85 seconds; like the other three, this timer stays disabled until it is started.
    ''' </summary>
    Private WithEvents TimerAccion As New System.Timers.Timer(85000)
    Private WithEvents TimerControlClave As New System.Timers.Timer(1000)

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnEntrada As System.Windows.Forms.Button
    Friend WithEvents BtnSalColacion As System.Windows.Forms.Button
    Friend WithEvents BtnEntColacion As System.Windows.Forms.Button
    Friend WithEvents BtnSalida As System.Windows.Forms.Button
    Friend WithEvents tmrIngreso As System.Windows.Forms.Timer
    Friend WithEvents LblMensaje As System.Windows.Forms.Label
    Friend WithEvents lblNTurno As System.Windows.Forms.Label
    Friend WithEvents PnlBtn As System.Windows.Forms.Panel
    Friend WithEvents pnlMsg As System.Windows.Forms.Panel
    Friend WithEvents lblHora As System.Windows.Forms.Label
    Friend WithEvents lblPersona As System.Windows.Forms.Label
    Friend WithEvents lblNPersona As System.Windows.Forms.Label
    Friend WithEvents ni_Ok As System.Windows.Forms.NotifyIcon
    Friend WithEvents MenuApp As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuAcerca As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSalir As System.Windows.Forms.MenuItem
    Friend WithEvents lblTurno As System.Windows.Forms.Label
    Friend WithEvents ptbApagate As System.Windows.Forms.PictureBox
    Friend WithEvents mnuForzeSin As System.Windows.Forms.MenuItem
    Friend WithEvents IconosBarraTareas As System.Windows.Forms.ImageList
    Friend WithEvents ni_Error As System.Windows.Forms.NotifyIcon
    Friend WithEvents ni_Licencia As System.Windows.Forms.NotifyIcon
    Friend WithEvents mnuSelecImpresora As System.Windows.Forms.MenuItem
    Friend WithEvents ImgLitBotones As System.Windows.Forms.ImageList
    Friend WithEvents ni_conexion As System.Windows.Forms.NotifyIcon
    Friend WithEvents CtmMenuError As System.Windows.Forms.ContextMenu
    Friend WithEvents mnitmSalir As System.Windows.Forms.MenuItem
    Friend WithEvents Ico_Actualizacion As System.Windows.Forms.NotifyIcon
    Friend WithEvents Ico_Sincro As System.Windows.Forms.NotifyIcon
    Friend WithEvents ImgListSincro As System.Windows.Forms.ImageList
    Friend WithEvents ImgListPcs As System.Windows.Forms.ImageList
    Friend WithEvents mnuInicioMarca As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMarcacionesDia As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIdentidad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRepararBD As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRepararBD2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMarcacionClave As System.Windows.Forms.MenuItem

    Private lapso_VerBandera As Long = 1000 '1000
    ''' <summary>
    ''' Typed Object, so this holds a boxed Integer 62 and any arithmetic on it is late bound.
    ''' </summary>
    Private Lapso_sensorMarca As Object = 62
    Private Lapso_ActivoClave As Long = 8


    Private oPersona As MxCL_Personal
    Private objEvento As MxCl_EvntNoAsign
    Private objpara As MxCl_Parametro
    Private objAsigna As MxCl_AsignacionTurnos
    Private objPersonal As MxCL_Personal
    Private objturno As MxCl_Turno


    Private ObjConfXML As MxStdBioSign.MxCL_ConfXML
    Private frmIngresaRut As MxFr_IngresaRut
    Private objVerIdentidad As MxFr_VerificaIdent


    Private RegAsig As String
    Private Evento_MarcaUlt As String = ""

    Private ProcesoActivo As String = ""
    Private VarEstado As String = ""
    Private ClaveUsuario As String = ""
    Private VariableAux As String = ""
    Private ValorAux As String = ""

    Private FechasHoras As DateTime
    ''' <summary>
    ''' Assigning Nothing to a DateTime gives DateTime.MinValue, not a null reference.
    ''' </summary>
    Private FechaMarcaUlt As DateTime = Nothing
    Private FechaHoraActivado As DateTime

    Private IdPersona As Double
    Private TA As Double

    Private Id_RegistroEvento As Long = 0
    Private Id_AsigTurno As Long = 0
    Private Lapso_EntreMarcaciones As Long = 5
    Private Id_PersonaMarca As Long = 0
    Private UmbralEventos As Long = 0
    Private Iterator As Long = 0
    Private cont As Long

    REM Ruta del puerto LPT1

    Public Const GENERIC_WRITE As Integer = &H40000000
    ''' <summary>
    ''' Win32 CreateFile disposition: open only a file or device that already exists and fail
    ''' otherwise.
    ''' </summary>
    Public Const OPEN_EXISTING As Integer = 3
    ''' <summary>
    ''' Lets other handles write to the same file or device while this handle is open.
    ''' </summary>
    Public Const FILE_SHARE_WRITE As Integer = &H2

    Private LPTPORT As String
    Private hPort As Integer
    Private retval As Integer


    Private lapso_Activacion As Long = 7
    Private lapso_Inactividad As Long = 90   '90
    Private Fecha_Activacion As DateTime
    Private obx_FrmMarcacion As MxFr_MarcacionClave
    Public FlagMarcaRut As Boolean = False

    Private Activo_BloqueInicial As Boolean = False
    'CONTROL DE LA ACTIVACION DE LOS TIMERS
    Private Control_Activacion As Boolean = True

    Private SemaforoInicial As Boolean = False
    Private Salir As Boolean = False
    Private enRolando As Boolean = False
    Private UltReg As Long = 0

    Private Marcacion_Automatica As Horarios_Marcacion = Horarios_Marcacion.Marcacion_Nula
    Public bMarcaActiva As Boolean = False

    ''' <summary>
    ''' The ANSI entry point, so lpFileName is marshalled as an ANSI string; on failure Win32
    ''' returns INVALID_HANDLE_VALUE, which reads as -1 here.
    ''' </summary>
    Public Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" ( _
        ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, _
        ByVal dwShareMode As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, _
        ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, _
        ByVal hTemplateFile As Integer) As Integer

    ''' <summary>
    ''' Win32 returns nonzero on success and zero on failure.
    ''' </summary>
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer
    ''' <summary>
    ''' Windows sends this message to top-level windows when the user session is ending.
    ''' </summary>
    Const WM_QUERYENDSESSION As Integer = &H11
    Private m_SystemShutdown As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Mono's forms are not safe from pool threads: the timers tick on this form's thread.
        For Each Reloj As Timers.Timer In {TmrVerificaBandera, TimerHora, TimerAccion, TimerControlClave}
            ' Must follow InitializeComponent, because the form has to be built before it can
            ' marshal Elapsed calls.
            Reloj.SynchronizingObject = Me
        Next
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, the call comes from the finalizer, so managed members are left
        ' alone and only the base class runs.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            ' Mono's NotifyIcon(container) does not join the container: the tray icons are disposed
            ' here, as one left visible to its finalizer at exit can hang the program.
            For Each icono As NotifyIcon In New NotifyIcon() {ni_Ok, ni_Error, ni_Licencia, ni_conexion, Ico_Actualizacion, Ico_Sincro}
                ' Runs after the container is released; disposing an icon also removes it from the
                ' notification area.
                icono.Dispose()
            Next
        End If
        ' Runs on both paths, so the form's own handle is always released.
        MyBase.Dispose(disposing)
    End Sub

End Class
