Imports System.Timers

Public Class MxFr_AcercaDe

    ''' <summary>
    ''' Ticks every 1000 ms. It is enabled only between Muestrate and Apagate, so it runs only while
    ''' the window is shown.
    ''' </summary>
    Private WithEvents TimerHora As System.Timers.Timer = New System.Timers.Timer(1000)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Mono's forms are not safe from pool threads: the clock ticks on this form's thread.
        TimerHora.SynchronizingObject = Me

    End Sub

#Region " Evento de Carga "

    Private Sub MxFr_AcercaDe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.lblversion.Text = Mx_Def_Generales.VersionSW
        Me.Opacity = 0
        Call Muestrate()
    End Sub

#End Region

#Region " Sub para aparecer "
    Private Sub Muestrate()
        Me.Opacity = 1
        Me.Visible = True
        Me.TimerHora.Enabled = True
        Me.Activate()
    End Sub
#End Region

#Region "Evento Cierre"
    Private Sub MxFr_AcercaDe_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Call Apagate()
    End Sub
#End Region

#Region " Sub para desaparecer "
    Private Sub Apagate()
        Me.Opacity = 0
        Me.TimerHora.Enabled = False
        Me.Visible = False
        Me.ShowInTaskbar = False
    End Sub
#End Region

#Region "Evento Presionar Teclas"
    ''' <summary>
    ''' Any key press ends the dialog; its Closing handler hides the window. Under Mono only a
    ''' DialogResult lets ShowDialog enable the forms it disabled again (hiding is not enough).
    ''' </summary>
    Private Sub MxFr_AcercaDe_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Me.DialogResult = DialogResult.Cancel
    End Sub

#End Region

End Class
