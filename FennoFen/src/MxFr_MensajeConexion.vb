' Shows a connection message window whose accept button shows image 1 of ImgListBotons while the
' pointer is over it and image 0 after the pointer leaves, and hides the window when the button is
' clicked.
Option Strict Off
Option Explicit On
Public Class MxFr_MensajeConexion

	Public Sub New()
		MyBase.New()
		
		'Llamada necesaria para el Diseñador de Windows Forms.
		InitializeComponent()
		
		'Agregue cualquier inicialización después de la llamada a InitializeComponent()
		
	End Sub

    Private Sub btnAceptar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnAceptar.MouseMove

        btnAceptar.Image = ImgListBotons.Images(1)

    End Sub

    Private Sub btnAceptar_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAceptar.MouseLeave

        btnAceptar.Image = ImgListBotons.Images(0)

    End Sub

    Private Sub MxFr_MensajeConexion_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Visible = True
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        ' Hiding the window instead of closing it keeps this form instance and its controls in
        ' existence, so the same instance can be made visible again.
        Me.Visible = False
    End Sub


End Class
