Imports System.Data.OleDb
Imports System.Web.Security

''' <summary>
''' Key marking: the person gives RUT and key. Id_Persona is the person found (0 when nobody),
''' read by the display after the dialog closes; cnx_SQL is the display's open connection.
''' </summary>
Public Class MxFr_MarcacionClave
    Public cnx_SQL As OleDbConnection
    Public Id_Persona As Long = 0

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim Personal As New MxCL_Personal(cnx_SQL)
        Dim Id As Double

        If txtrut.Text.Trim = "" Or txtClave.Text.Trim = "" Then
            lblMsgerror.Text = "Ingrese su RUT y su clave."
            lblMsgerror.Visible = True
            Return
        End If

        ' The key is kept hashed, as MxFr_IngresaRut hashes it.
        Id = Personal.RutClave_Valida(txtrut.Text.Trim(), FormsAuthentication.HashPasswordForStoringInConfigFile(txtClave.Text.Trim(), "MD5"))
        If Id > 0 AndAlso Personal.Existe_MarcacionClave(CLng(Id)) > 0 Then
            Id_Persona = CLng(Id)
            Rut_Persona = txtrut.Text.Trim()
            Me.Close()
        Else
            lblMsgerror.Text = IIf(Id > 0, "Usted no tiene marcacion con clave.", "RUT o clave incorrectos.")
            lblMsgerror.Visible = True
            txtClave.Text = ""
            txtClave.Focus()
        End If
    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Id_Persona = 0
        Me.Close()
    End Sub
End Class
