''' <summary>
''' Small status window that places itself at the bottom-right of the screen's working area and
''' reports progress through a progress bar. Callers set MaxRange before the form loads, because
''' Load copies it into the bar's Maximum, then set StatRange and call UpdateBar to move the bar. A
''' StatRange outside 0 to MaxRange throws when it is assigned. Showing the form starts a ten-second
''' timer, and closing it hides the form and stops that timer.
''' </summary>
Public Class frmStatus

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Public Event Sincronizar()
    Dim TimerHora As New System.Timers.Timer(10000) ' 10 segundos
    Dim HSincro1 As Int32
    Public MaxRange As Long = 0
    Public StatRange As Long = 0

    Private Sub frmStatus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SetBounds(Screen.GetWorkingArea(Me).Width - Me.Width, _
                      Screen.GetWorkingArea(Me).Height - Me.Height, _
                     Me.Width, Me.Height)
        Me.pbarStatus.Maximum = CInt(Me.MaxRange)
        Me.pbarStatus.Minimum = 0
        Muestrate()
    End Sub

    Sub UpdateBar()
        Me.Refresh()
        Me.pbarStatus.Value = CInt(Me.StatRange)
    End Sub


    Private Sub Muestrate()
        Me.Opacity = 1
        Me.Visible = True
        TimerHora.Enabled = True
        Me.Activate()

        Dim ultimahora As Long
    End Sub

    Private Sub Apagate()
        Me.Opacity = 0
        TimerHora.Enabled = False
        Me.Visible = False
        Me.ShowInTaskbar = False
    End Sub

    Private Sub frmStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Apagate()
    End Sub

End Class
