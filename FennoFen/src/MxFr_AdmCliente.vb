Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.ComponentModel
Imports System.Web.Security

''' <summary>
''' Edits the client and point identifiers and an optional password held in the configuration file
''' named by FileConf, through MxStdBioSign.MxCL_ConfXML. On load, Cargar_XML fills the shared
''' fields, which are copied into the text boxes. On save, Validar checks the boxes, the fields are
''' overwritten from them, and Guardar_XML writes them back. The form then reloads, so the boxes
''' show the stored values again.
''' </summary>
Public Class MxFr_AdmCliente
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'El Diseñador de Windows Forms requiere este método.
    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

#End Region
    ''' <summary>
    ''' These fields carry values between the text boxes and the configuration file; Password is
    ''' only assigned when saving.
    ''' </summary>
    Dim Id_Cliente As String
    Dim Id_Punto As String
    Dim Password As String

    Private Sub MxFr_AdmCliente_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Cargar_XML() Then
            txtId_Cliente.Text = Id_Cliente
            txtId_Punto.Text = Id_Punto
            txtPassword.Text = ""
            txtValidarPass.Text = ""
            txtId_Punto.Focus()
        Else
            MsgBox("Error al cargar Configuracion del cliente", , "")
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only if the constructor and both reads finish without an exception; any failure
    ''' returns False, and the load handler then closes the form.
    ''' </summary>
    Private Function Cargar_XML() As Boolean
        Dim Flag As Boolean = False
        Dim MiXML As MxStdBioSign.MxCL_ConfXML

        Try
            MiXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
            With MiXML

                Id_Cliente = .ExtraerValoresXML(FileConf, "IDCLIENTE")
                Id_Punto = .ExtraerValoresXML(FileConf, "IDPUNTO")

            End With
            MiXML = Nothing
            Flag = True

        Catch Exx As Exception
            Flag = False
        Finally

        End Try
        Return Flag
    End Function

    ''' <summary>
    ''' Checks run in order and stop at the first failure, focusing the offending box. Two blank
    ''' password boxes pass, which leaves the stored password untouched. Otherwise the MD5 hashes of
    ''' the trimmed entries are compared, so "abc" and " abc " match, while one blank box and one
    ''' filled box fail.
    ''' </summary>
    Private Function Validar() As Boolean
        Dim Flag As Boolean = True
        If txtId_Punto.Text.Trim = "" Then
            MsgBox("Debe ingresar el ID del Punto", , "BioSign")
            txtId_Punto.Focus()
            Flag = False
        ElseIf txtId_Cliente.Text.Trim = "" Then
            MsgBox("Debe ingresar el ID del Cliente", , "BioSign")
            txtId_Cliente.Focus()
            Flag = False
        ElseIf txtPassword.Text.Trim = "" And txtValidarPass.Text.Trim = "" Then
            'No hay ningun problema
        ElseIf FormsAuthentication.HashPasswordForStoringInConfigFile(txtPassword.Text.Trim, "MD5") = FormsAuthentication.HashPasswordForStoringInConfigFile(txtValidarPass.Text.Trim, "MD5") Then
        Else
            MsgBox("Las claves ingresadas deben ser iguales", , "BioSign")
            txtValidarPass.Focus()
            txtValidarPass.Select(0, txtValidarPass.Text.Length)
            Flag = False
        End If
        Return Flag
    End Function

    Private Function Guardar_XML() As Boolean
        Dim Flag As Boolean = False
        Dim MiXML As MxStdBioSign.MxCL_ConfXML
        Try
            MiXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
            With MiXML
                .GrabaValoresXML(FileConf, "IDCLIENTE", Id_Cliente)
                .GrabaValoresXML(FileConf, "IDPUNTO", Id_Punto)
                ' CRYPT is written only for a non-blank password, and only as its MD5 hash, so
                ' saving with empty boxes keeps the earlier hash.
                If Password.Trim <> "" Then
                    .GrabaValoresXML(FileConf, "CRYPT", FormsAuthentication.HashPasswordForStoringInConfigFile(Password, "MD5"))
                End If
            End With
            MiXML = Nothing
            Flag = True
        Catch Exx As Exception
            Flag = False
        Finally

        End Try
        Return Flag
    End Function

    Private Sub btnSalir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub

    Private Sub btnGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGuardar.Click
        If Validar() Then
            Id_Cliente = txtId_Cliente.Text
            Id_Punto = txtId_Punto.Text
            Password = txtPassword.Text
            If Guardar_XML() Then
                MsgBox("Se ha registrado con exito los cambios.", , "BioSign")
                ' Rerunning the load handler rereads the file and clears both password boxes after
                ' a successful save.
                MxFr_AdmCliente_Load(sender, e)
                Me.Activate()
            Else
                MsgBox("Se origino un error al intentar relizar los cambios.", , "BioSign")
            End If
        End If
    End Sub
End Class
