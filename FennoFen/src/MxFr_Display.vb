' Declares the main form's shared state: Win32 file-handle imports, four System.Timers timers
' whose Elapsed events run on the form's thread, the fields their handlers share, and the controls
' and tray icons set up by InitializeComponent. The constructor runs base and designer setup
' before binding the timers to the form. Dispose releases the designer container, then each tray
' icon, then the base form.
Imports MxStdBioSign.MxCL_ConfXML
Imports System.ComponentModel
Imports FennoFen.Mx_SerialPort
Imports System.Data.OleDb
Imports MxStdBioSign
Imports MxSincronizacion
Imports System.Threading
Imports System.Runtime.InteropServices
Imports NSAutentia.VCL

Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Binds the ANSI CreateFileA export. Handles are passed and returned as 32-bit Integer values,
    ''' and SECURITY_ATTRIBUTES is passed ByRef so the callee receives a pointer to the structure.
    ''' </summary>
    Public Declare Function CreateFile Lib "kernel32" Alias _
    "CreateFileA" (ByVal lpFileName As String, _
    ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, _
    ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES, ByVal dwCreationDisposition _
    As Integer, ByVal dwFlagsAndAttributes As Integer, _
    ByVal hTemplateFile As Integer) As Integer

    ''' <summary>
    ''' Releases a handle obtained through CreateFile; by Win32 convention a nonzero return means
    ''' success.
    ''' </summary>
    Public Declare Function CloseHandle Lib "kernel32" _
    (ByVal hObject As Integer) As Integer

#Region " Codigo generado por el Diseñador de Windows Forms "

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Mono's forms are not safe from pool threads: the timers tick on this form's thread.
        For Each Reloj As Timers.Timer In {TmrVerificaBandera, TimerHora, TimerAccion, TimerControlClave}
            ' With SynchronizingObject set, each Elapsed event is raised through the form's
            ' Invoke, so handlers can touch controls directly; only events raised after this
            ' assignment are affected.
            Reloj.SynchronizingObject = Me
        Next
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            ' Mono's NotifyIcon(container) does not join the container: the tray icons are disposed
            ' here, as one left visible to its finalizer at exit can hang the program.
            For Each icono As NotifyIcon In New NotifyIcon() {ni_Ok, ni_Error, ni_Licencia, ni_conexion, Ico_Actualizacion, Ico_Sincro}
                ' This relies on all six icon fields having been created by InitializeComponent,
                ' since Dispose is called on each without a Nothing check.
                icono.Dispose()
            Next
        End If
        ' The base form is disposed last, so its own teardown runs after the parts this class owns
        ' are released.
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' No interval is given here, so unless it is set elsewhere this timer keeps the
    ''' System.Timers.Timer default of 100 ms.
    ''' </summary>
    WithEvents TmrVerificaBandera As New System.Timers.Timer

#Region "Declaraciones Timer"

    '--- declaraciones tmrHora
    Private WithEvents TimerHora As New System.Timers.Timer("1000")
    '--- declaraciones tmrAccion
    Private WithEvents TimerAccion As New System.Timers.Timer("85000")
    '--- declaraciones tmrControlClave
    Private WithEvents TimerControlClave As New System.Timers.Timer("1000")

#End Region

    Private lapso_VerBandera As Long = 1000
    ''' <summary>
    ''' Declared As Object, so 62 is held as a boxed Integer, and any arithmetic on it goes through
    ''' late binding.
    ''' </summary>
    Private Lapso_sensorMarca As Object = 62
    Private Lapso_ActivoClave As Long = 8
    '======================================================================
#Region "Variables"

    Private oPersona As MxCL_Personal
    Private objEvento As MxCl_EvntNoAsign
    Private objpara As MxCl_Parametro
    Private objAsigna As MxCl_AsignacionTurnos
    Private objPersonal As MxCL_Personal
    Private objturno As MxCl_Turno
    Private ObjConfXML As MxCL_ConfXML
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
    ''' Assigning Nothing to a DateTime yields DateTime.MinValue, not a null reference, so a test
    ''' for an unset value has to compare against MinValue.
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
    ''' <summary>
    ''' The brackets are needed because Iterator is a Visual Basic keyword.
    ''' </summary>
    Private [Iterator] As Long = 0
    ''' <summary>
    ''' These constants have no As clause, so each takes its type from its literal, which is Integer
    ''' here. &amp;H40000000 is 1073741824, still inside Integer range, which matches the Integer
    ''' parameters of CreateFile.
    ''' </summary>
    Public Const GENERIC_WRITE = &H40000000
    Public Const OPEN_EXISTING = 3
    Public Const FILE_SHARE_WRITE = &H2
    Private LPTPORT As String
    Private hPort As Integer
    Private retval As Integer
    Private cont As Long
    Private lapso_Activacion As Long = 7
    Private lapso_Inactividad As Long = 90
    Private Fecha_Activacion As Date
    Private obx_FrmMarcacion As MxFr_MarcacionClave
    Public FlagMarcaRut As Boolean = False
    Private Activo_BloqueInicial As Boolean = False
    Private Control_Activacion As Boolean = True
    Private SemaforoInicial As Boolean = False
    Private Salir As Boolean = False
    Private enRolando As Boolean = False
    Private UltReg As Long = 0
    Private Marcacion_Automatica As Horarios_Marcacion = Horarios_Marcacion.Marcacion_Nula
    ''' <summary>
    ''' Dim at class level declares a Private field, which starts as False.
    ''' </summary>
    Dim m_SystemShutdown As Boolean
    ''' <summary>
    ''' &amp;H11 is 17, the Windows message sent to ask whether the session may end.
    ''' </summary>
    Private Const WM_QUERYENDSESSION As Integer = &H11

    Public bMarcaActiva As Boolean = False

#End Region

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
    Friend WithEvents ImgLitBotones As System.Windows.Forms.ImageList
    Friend WithEvents mnuSelecImpresora As System.Windows.Forms.MenuItem
    Friend WithEvents ni_conexion As System.Windows.Forms.NotifyIcon
    Friend WithEvents CtmMenuError As System.Windows.Forms.ContextMenu
    Friend WithEvents mnitmSalir As System.Windows.Forms.MenuItem
    Friend WithEvents ImgListBotons As System.Windows.Forms.ImageList
    Friend WithEvents Ico_Actualizacion As System.Windows.Forms.NotifyIcon
    Friend WithEvents Ico_Sincro As System.Windows.Forms.NotifyIcon
    Friend WithEvents ImgListPcs As System.Windows.Forms.ImageList
    Friend WithEvents mnuMarcacionesDia As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInicioMarca As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIdentidad As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRepararBD As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRepararBD2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMarcacionClave As System.Windows.Forms.MenuItem
#End Region

End Class
