' Shows and manages an icon with a balloon message in the Windows notification area by calling
' Shell_NotifyIcon directly with a NOTIFYICONDATA structure kept in a field. Inicio fills that
' structure from a form, an icon, a title and a message, then adds the icon. Modifica_Icono,
' Modifica_Globo and Limpia_Icono reuse the same structure, so Inicio must have run first. Mouse
' actions on the tray icon come back as MouseMove events of the stored form. MouseMove decodes
' them, reshowing the balloon on a double click and showing the context menu on a right-button
' release.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Public Class MxCl_IconoMagic


    Private WithEvents p_form As System.Windows.Forms.Form

    '--- constants for InitCommonControlsEx
    Private Const ICC_LISTVIEW_CLASSES As Short = &H1S '// listview, header
    Private Const ICC_TREEVIEW_CLASSES As Short = &H2S '// treeview, tooltips
    Private Const ICC_BAR_CLASSES As Short = &H4S '// toolbar, statusbar, trackbar, tooltips
    Private Const ICC_TAB_CLASSES As Short = &H8S '// tab, tooltips
    Private Const ICC_UPDOWN_CLASS As Short = &H10S '// updown
    Private Const ICC_PROGRESS_CLASS As Short = &H20S '// progress
    Private Const ICC_HOTKEY_CLASS As Short = &H40S '// hotkey
    Private Const ICC_ANIMATE_CLASS As Short = &H80S '// animate
    ''' <summary>
    ''' &amp;HFF is the OR of the eight flags above it, &amp;H1 through &amp;H80.
    ''' </summary>
    Private Const ICC_WIN95_CLASSES As Short = &HFFS
    Private Const ICC_DATE_CLASSES As Short = &H100S '// month picker, date picker, time picker, updown
    Private Const ICC_USEREX_CLASSES As Short = &H200S '// comboex
    Private Const ICC_COOL_CLASSES As Short = &H400S '// rebar (coolbar) control
    
    Dim Ini As tagINITCOMMONCONTROLSEX
    
    '--- structure tagINITCOMMONCONTROLSEX
    Private Structure tagINITCOMMONCONTROLSEX
        Dim dwSize As Integer    '//size of this structure
        Dim dwICC As Integer    '// flags indicating which classes to be initialized
    End Structure
    '--- end of UDT

    '--- Shell_NotifyIcon constants
    Private Const NOTIFYICON_VERSION As Short = 3
    '--- messages
    Private Const WM_RBUTTONUP As Short = &H205s
    Private Const WM_LBUTTONDBLCLK As Short = &H203s
    Private Const WM_MOUSEMOVE As Short = &H200s
    Private Const WM_USER As Short = &H400s
    '--- newer balloon constants
    Private Const NIN_BALLOONSHOW As Integer = WM_USER + 2
    Private Const NIN_BALLOONHIDE As Integer = WM_USER + 3
    Private Const NIN_BALLOONTIMEOUT As Integer = WM_USER + 4
    Private Const NIN_BALLOONUSERCLICK As Integer = WM_USER + 5
    '--- flags for NOTIFYICONDATA.uFlags
    Private Const NIF_ICON As Short = &H2s
    Private Const NIF_MESSAGE As Short = &H1s
    Private Const NIF_TIP As Short = &H4s
    Private Const NIF_STATE As Short = &H8s '/ these are supported only in newer windows versions (ie XP)
    Private Const NIF_INFO As Short = &H10s
    '--- for NOTIFYICONDATA.dwInfoFlags
    Private Const NIIF_NONE As Short = &H0s
    Private Const NIIF_INFO As Short = &H1s
    Private Const NIIF_WARNING As Short = &H2s
    Private Const NIIF_ERROR As Short = &H3s '/ for Shell_NotifyIcon
    Private Const NIM_ADD As Short = &H0s
    Private Const NIM_DELETE As Short = &H2s
    Private Const NIM_MODIFY As Short = &H1s
    Private Const NIM_SETFOCUS As Short = &H3s
    Private Const NIM_SETVERSION As Short = &H4s

    '--- structure NOTIFYICONDATA
    Private Structure NOTIFYICONDATA
        Dim cbSize As Integer
        Dim hwnd As Integer
        Dim uID As Integer
        Dim uFlags As Integer
        Dim uCallbackMessage As Integer
        Dim hIcon As Integer
        ''' <summary>
        ''' Each string field is marshalled inline as a fixed character buffer of the given length,
        ''' as the shell's structure expects, which is why the assigned texts end with vbNullChar.
        ''' </summary>
        <VBFixedString(128), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=128)> Dim szTip As String    '// wyświetlany tekst
        Dim dwState As Integer
        Dim dwStateMask As Integer
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=256)> Dim szInfo As String
        Dim uTimeout As Integer
        <VBFixedString(64), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=64)> Dim szInfoTitle As String
        Dim dwInfoFlags As Integer
    End Structure
    '--- end of UDT

    Private Notify As NOTIFYICONDATA
    Private p_Menu As System.Windows.Forms.ContextMenu

    '--- library funcs
    '--- for API function: InitCommonControlsEx 
    <System.Runtime.InteropServices.DllImport("comctl32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, exactspelling:=True)> _
    Private Shared Function InitCommonControlsEx(ByRef lpInitCtrls As tagINITCOMMONCONTROLSEX) As Boolean

    End Function
    '--- for API function: Shell_NotifyIcon 
    <System.Runtime.InteropServices.DllImport("shell32", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, exactspelling:=True)> _
    Private Shared Function Shell_NotifyIcon(ByVal dwMessage As Integer, ByRef lpData As NOTIFYICONDATA) As Boolean
    End Function

    ''' <summary>
    ''' Set True when the icon is added or modified and False when it is deleted; this class never
    ''' reads it.
    ''' </summary>
    Public Visible As Boolean = False
    Public Sub MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles p_form.MouseMove

        ' Divides the .NET flag values down to VB6-style codes: MouseButtons.Left is &H100000,
        ' which gives 1, and Right gives 2. ModifierKeys below maps Shift, Control and Alt to 1, 2
        ' and 4 the same way.
        Dim Button As Short = CShort(eventArgs.Button \ &H100000)
        Dim Msg As Integer
        Dim pt As Point
    
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim Y As Single
        Dim X As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        Y = VB6.PixelsToTwipsY(eventArgs.X)
    
        ' The menu is shown at the current cursor position converted to the form's client
        ' coordinates, which is what ContextMenu.Show expects.
        pt = p_form.PointToClient(System.Windows.Forms.Cursor.Position)
        ' Inicio registers 512 (WM_MOUSEMOVE) as the callback message, so each shell notification
        ' arrives as a mouse move on the form. The real mouse message rides in lParam and surfaces
        ' as the X coordinate. Converting eventArgs.X to twips and back to pixels recovers it, for
        ' example &H203 for a double click.
        Msg = CInt(Y / VB6.TwipsPerPixelX)
        '// caso rejestracji
        Select Case Msg
            Case WM_LBUTTONDBLCLK
                Modifica_Globo()
            Case WM_RBUTTONUP
                p_Menu.Show(p_form, pt)
            Case NIN_BALLOONUSERCLICK
        End Select
    End Sub

    Private p_Icono As System.Drawing.Icon
    ''' <summary>
    ''' Muestra el icono con su globo de mensaje en el area de notificacion
    ''' </summary>
    ''' <param name="oForms">Formularios que son tomados en cuenta</param>
    ''' <param name="ico">Icono de sistema</param>
    ''' <param name="TipoMensaje">niinfo=1 ,warning =2,error=3</param> 
    ''' <remarks>TipoMensaje niinfo=1 ,warning =2,error=3</remarks>
    Public Sub Inicio(ByRef oForms As Form, ByVal ico As Icon, ByVal TipoMensaje As Short, ByVal Titulo As String, ByVal Mensaje As String, ByRef oMenu As System.Windows.Forms.ContextMenu)
        p_form = oForms
        p_Menu = oMenu
        p_Icono = ico
        With Notify
            ' Len gives the structure's byte size, which the shell reads to know which layout it
            ' received.
            .cbSize = Len(Notify)
            ' Both handles are narrowed to the Integer fields the structure declares.
            .hIcon = ico.Handle.GetHashCode
            .hwnd = p_form.Handle.ToInt32
            .uCallbackMessage = 512
            .szTip = Mensaje & vbNullChar
            ' 23 is NIF_MESSAGE 1 + NIF_ICON 2 + NIF_TIP 4 + NIF_INFO 16, so the callback, icon,
            ' tooltip and balloon fields are all applied.
            .uFlags = 23
            ' Uses the NIIF values: 1 for info, 2 for warning, 3 for error, and 0 for no balloon
            ' icon.
            .dwInfoFlags = TipoMensaje
            .szInfoTitle = Titulo & vbNullChar
            .szInfo = Mensaje & vbNullChar
            .uTimeout = 1
            ' The window handle and uID 1 identify this icon, and the later modify and delete
            ' calls send the same pair.
            .uID = 1
        End With

        Me.Visible = True
        Shell_NotifyIcon(NIM_ADD, Notify)
    End Sub
    Public Sub Limpia_Icono()
        Me.Visible = False
        Shell_NotifyIcon(NIM_DELETE, Notify)
    End Sub
    Public Sub Modifica_Icono(ByVal ico As System.Drawing.Icon)
        Me.Visible = True
        With Notify
            .hIcon = ico.Handle.GetHashCode
            ' 2 is NIF_ICON alone, so only the icon changes and no balloon is shown. This value
            ' stays in Notify until Modifica_Globo resets it.
            .uFlags = 2
        End With
        Shell_NotifyIcon(NIM_MODIFY, Notify)
    End Sub


    Public Sub Modifica_Globo()
        Me.Visible = True
        With Notify
            ' Restoring 23 re-applies the balloon fields, which repeats the title and message
            ' stored by Inicio.
            .uFlags = 23
        End With
        Shell_NotifyIcon(NIM_MODIFY, Notify)
    End Sub

End Class
