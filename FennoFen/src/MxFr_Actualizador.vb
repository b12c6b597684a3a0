' Shows an update notice pinned to the bottom-right corner of the screen's working area and
' reports the user's choices to its owner through two events. The close icon raises CerrarVentana
' and swaps between the first two images of ilIconos on hover; the update link sets two shared
' flags before raising Actualizar.
Option Strict Off
Option Explicit On

Partial Public Class MxFr_Actualizador
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Declaraciones"
    'Constantes
    'Variables
    'Objetos
#End Region
#Region "Eventos"
    ''' <summary>
    ''' Raised only by the close icon; nothing in this form hides or closes it in response.
    ''' </summary>
    Public Event CerrarVentana()
    Public Event Actualizar()
#End Region
#Region "Eventos del Formulario"
    Private Sub pibCerrar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pibCerrar.Click
        RaiseEvent CerrarVentana()
    End Sub
    Private Sub pibCerrar_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles pibCerrar.MouseHover
        pibCerrar.Cursor = Cursors.Hand
        pibCerrar.Image = ilIconos.Images.Item(1)
        pibCerrar.Refresh()
    End Sub
    Private Sub pibCerrar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pibCerrar.MouseLeave
        pibCerrar.Image = ilIconos.Images.Item(0)
        pibCerrar.Refresh()
    End Sub

    Private Sub MxFr_Actualizador_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Subtracting the form's size from the working area's width and height sets the top-left
        ' so the window ends flush in the bottom-right corner, e.g. a 1920x1040 area and a 300x100
        ' form give 1620,940.
        Me.SetBounds(Screen.GetWorkingArea(Me).Width - Me.Width, Screen.GetWorkingArea(Me).Height - Me.Height, Me.Width, Me.Height)

    End Sub
    Private Sub lnkbtnActualiza_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkbtnActualiza.LinkClicked
        ' Both flags are set before the event is raised, so Actualizar handlers already see the
        ' new state.
        Bandera_IcoActualizador2 = False
        Bandera_IcoActualizador = True
        RaiseEvent Actualizar()
    End Sub

    Private Sub MxFr_Actualizador_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Every close request but the program's exit is cancelled, so the notice can only be
        ' hidden; CerrarVentana handlers must hide it, not close it.
        e.Cancel = Not SalidaDeAplicacion
    End Sub
#End Region
#Region "Propiedades de la Clase"
#End Region

#Region "Metodos y Funciones de la Clase"


#End Region

End Class
