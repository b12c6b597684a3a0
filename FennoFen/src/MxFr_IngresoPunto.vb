' Registers this station's point number. The typed number is validated, then each configured
' web-service server is asked in turn for the client ID tied to that point. On success, both IDs
' are saved to the configuration file, that file is copied to two backups, the database repair
' program is launched and the application exits.
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Services.Protocols
Imports System.Net.NetworkInformation
Imports MxStdBioSign

Public Class MxFr_IngresoPunto

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Declaraciones"
    Private IDLector As String
    Private URLPunto As String = "/WebService/MxWs_Personal.asmx"
    Private Salir As Boolean = False
    ''' <summary>
    ''' Filled by Validaciones with one line per failed check and shown in the validation error box.
    ''' </summary>
    Private Mensaje As String
#End Region

#Region "Eventos Formularios"
    Private Sub MxFr_IngresoPunto_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
#End Region

#Region "Botones"
    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim vlConfXML As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)

        If Validaciones() = True Then
            If Me.TextBoxPunto.Text.Trim <> "" Then
                Dim vlExito As Boolean = False
                Dim vlServidor As String
                Dim vlWs_Personal As MxWs_Personal.MxWs_Personal = New MxWs_Personal.MxWs_Personal
                Dim vlConfXML2 As MxStdBioSign.MxCL_ConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
                ' Servers are tried in configuration order, and the loop stops at the first call
                ' that returns without an exception, so later servers are contacted only after
                ' earlier ones throw.
                For Each vlServidor In vlConfXML2.HttpColeccion
                    Try
                        vlWs_Personal.Url = "http://" & vlServidor & URLPunto
                        ' A reply of 0 still counts as success and ends the loop, and is then
                        ' treated as an unknown point below.
                        IdCliente = vlWs_Personal.Existe_Punto(Me.TextBoxPunto.Text.Trim, PassCliente)
                        vlExito = True
                    Catch ex As Exception
                        vlExito = False
                        vlConfXML.EscribirLog(DirLog, "No se pudo obtener ID Cliente : " & ex.ToString, 1)
                    End Try
                    If vlExito = True Then
                        Exit For
                    End If
                Next
                ' IdCliente is not reset before the loop, so when every server throws, this test
                ' sees its value from before the click.
                If IdCliente = 0 Then
                    Me.LabelError.Visible = True
                Else
                    Me.LabelError.Visible = False
                    ' Both keys are written before the copies are made, so the two backup files
                    ' already hold the new IDs.
                    vlConfXML2.GrabaValoresXML(FileConf, "IDPUNTO", Me.TextBoxPunto.Text.Trim)
                    vlConfXML2.GrabaValoresXML(FileConf, "IDCLIENTE", CStr(IdCliente))
                    NumPunto = Me.TextBoxPunto.Text.Trim
                    CopiaArchivo(FileConf, FileConfBck)
                    CopiaArchivo(FileConf, FileConfBck2)
                    ' When the repair executable exists, this call closes the form and exits by
                    ' itself; otherwise it only logs and the next line exits.
                    Repara_TraeBD()
                    Application.Exit()
                End If
            End If
        Else
            MessageBox.Show("Error de Validación - Error de validacion en los campos " & vbCr & Mensaje, "Validacion", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub


    Private Sub Repara_TraeBD()
        Dim vlConfXML As MxStdBioSign.MxCL_ConfXML
        ' Repair runs only if MxReparador.exe is present in DirWork.
        If Existe_Ejecutable(DirWork, "MxReparador.exe") = True Then
            vlConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
            vlConfXML.EscribirLog(DirLog, "Se procedera a ejecutar reparador.", 1)
            Lanzar_AppReparadorBD("MxReparador", "FennoFen", "SILENCIO")
            Salir = True
            GC.Collect()
            Me.Close()
            Application.Exit()
        Else
            vlConfXML = New MxStdBioSign.MxCL_ConfXML(FileConf)
            vlConfXML.EscribirLog(DirLog, "Error, no se encuentra el ejecutable de reparacion de base de datos.", 1)
        End If
        vlConfXML = Nothing
    End Sub

    ''' <summary>
    ''' End stops the process at once without raising the form's closing events.
    ''' </summary>
    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        End
    End Sub


    ''' <summary>
    ''' Returns False when the number is blank or fails IsNumeric, e.g. "12a" fails while "12"
    ''' passes.
    ''' </summary>
    Private Function Validaciones() As Boolean
        Dim Resp As Boolean = True
        Mensaje = ""
        If Me.TextBoxPunto.Text.Trim = "" Then
            Resp = False
            Mensaje = Mensaje & " * Número del Punto" & vbCr
        Else
            If Not IsNumeric(Me.TextBoxPunto.Text.Trim) Then
                Resp = False
                Mensaje = Mensaje & " * El Número del Punto no acepta caracteres" & vbCr
            End If
        End If
        Return Resp
    End Function
#End Region

End Class
