Imports System.Data.OleDb
Imports System.Data
Imports System.Web.Security

Public Class MxFr_IngresaRut
    ''' <summary>
    ''' Nothing in this class assigns pAutentia2, yet ingreso_Autentia calls it directly, so the
    ''' caller sets it before Aceptar is pressed. bEstadoVentana starts at -1 and is set to 0 on
    ''' acceptance, 1 when the external check rejects the person, 2 on cancel or close, and 3 on a
    ''' wrong key.
    ''' </summary>
    Public pAutentia2 As ZalveNor.Autentia

    'Este evento se utiliza para controlar que use la forma boton Aceptar
    Public bEstadoVentana As Integer = -1
    '0 Indica que esta Ok

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Only emptiness is checked. The error label is shown without changing its text, so it keeps
    ''' whatever message it last held.
    ''' </summary>
    Private Function ValidaCampo() As Boolean
        Dim bValida As Boolean
        bValida = True

        If txtrut.Text.Trim = "" Then
            lblMsgerror.Visible = True
            Return False
        Else
            lblMsgerror.Visible = False
        End If

        Return bValida

    End Function

    ''' <summary>
    ''' Success means Existe_Rut returned any nonzero value.
    ''' </summary>
    Private Function valida_Rut(ByVal StrRut As String, ByRef obx_Conexion As OleDbConnection) As Boolean
        Dim bExitoValida As Boolean

        bExitoValida = False

        Dim myCL_Personal As MxCL_Personal = New MxCL_Personal(obx_Conexion)
        If myCL_Personal.Existe_Rut(StrRut) <> 0 Then
            bExitoValida = True
        Else
            bExitoValida = False
        End If

        myCL_Personal = Nothing

        Return bExitoValida

    End Function

    ''' <summary>
    ''' The same button press runs this twice for a person with key marking. On the first press the
    ''' key box is still hidden, so the hash is taken from whatever it holds, usually nothing. When
    ''' that fails, the box is revealed and the next press checks the typed key.
    ''' </summary>
    Private Function Proceso_IngresoMarcacion(ByRef obx_Conexion As OleDb.OleDbConnection) As Boolean
        Dim bExito As Boolean = True
        Try


            'Verifica si tiene marcacion clave
            If existe_MarcacionClave(txtrut.Text.Trim(), obx_Conexion) Then
                'Verifico su clave de ingreso
                Dim Var_Cripto As String

                'Creo Clave Criptografica:
                Var_Cripto = FormsAuthentication.HashPasswordForStoringInConfigFile(txtClave.Text.Trim(), "MD5")

                'Controlo si Rut y clave de acceso corresponde
                If valida_ClaveAcceso(txtrut.Text.Trim(), Var_Cripto, obx_Conexion) Then
                    ' Rut_Persona is not declared in this class; it carries the accepted RUT out
                    ' of the form after it closes.
                    Rut_Persona = txtrut.Text.Trim()
                    lblMsgerror.Visible = False
                    bEstadoVentana = 0
                    bExito = True
                Else
                    bEstadoVentana = 3
                    lblMsgerror.Visible = True

                    ' The hidden key box marks the first attempt, so it gets an explanatory
                    ' message rather than a wrong-key message.
                    If txtClave.Visible = False Then
                        lblMsgerror.Text = "Usted tiene marcacion con clave."
                    Else
                        lblMsgerror.Text = "Ingrese correctamente su clave."
                    End If

                    lblClave.Visible = True
                    txtClave.Visible = True
                    Me.Refresh()

                    txtClave.Focus()
                    bExito = False
                End If
            Else
                ' People without key marking are verified only through pAutentia2.
                bExito = ingreso_Autentia()
            End If
        Catch ex As Exception
            ' Any exception from the lookups or the verification becomes a plain failure.
            ' bEstadoVentana keeps its previous value, and the form stays open.
            bExito = False
        End Try

        Return bExito

    End Function

    Private Function ingreso_Autentia() As Boolean
        ' The last character is the check digit; for example, "12345678K" splits into Rut
        ' "12345678" and DV "K". ValidaCampo has already rejected empty text.
        Dim Rut As String = txtrut.Text.Trim().Substring(0, txtrut.Text.Trim().Length - 1)
        Dim DV As String = txtrut.Text.Trim().Substring(txtrut.Text.Trim().Length - 1, 1)

        ' The indexes used below follow the order of this name list: 1 is Rut, 2 is DV and 3 is
        ' Erc.
        pAutentia2.ParamsInit("Rut,DV,Erc,ErcDesc,NroAudit,oRut,oDV,oNombres,oApPaterno,oApMaterno")
        pAutentia2.ParamsSet(1, Rut)
        pAutentia2.ParamsSet(2, DV)
        Dim iERC As Integer = pAutentia2.Transaccion2("verifica")

        ' Acceptance depends only on the Erc parameter coming back as the string "0".
        If pAutentia2.ParamsGet(3) = "0" Then
            Rut_Persona = txtrut.Text.Trim()
            lblMsgerror.Visible = False
            bEstadoVentana = 0
            Return True
        Else
            bEstadoVentana = 1
            lblMsgerror.Text = "Persona no reconocida en la base Autentia."
            lblMsgerror.Visible = True
            Me.Refresh()
            Return False
        End If


    End Function

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Dim conexionSQL As OleDbConnection
        Dim bExito As Boolean = False

        Try

            ' The connection is opened before the field check, so it is disposed on every path
            ' below.
            conexionSQL = New OleDbConnection(Mx_Def_Generales.strCon)
            conexionSQL.Open()


            If ValidaCampo() Then


                'Si rut es valido => busca rut en la base de Personas
                If valida_Rut(txtrut.Text.Trim(), conexionSQL) Then
                    bExito = Proceso_IngresoMarcacion(conexionSQL)
                Else

                    'Busca la posibilidad de que tenga Digito verificador K.
                    Dim StrRut As String = ""

                    ' As a fallback, the last character is replaced with K, so "123456780" is
                    ' retried as "12345678K". Text already ending in K is looked up unchanged a
                    ' second time.
                    StrRut = txtrut.Text.Trim()
                    StrRut = Microsoft.VisualBasic.Left(StrRut, StrRut.Length - 1)
                    StrRut += "K"

                    If valida_Rut(StrRut, conexionSQL) Then
                        ' On a hit, the textbox is rewritten so the marking checks and Rut_Persona
                        ' use the K form.
                        txtrut.Text = StrRut
                        bExito = Proceso_IngresoMarcacion(conexionSQL)
                    Else
                        lblMsgerror.Visible = True
                        lblMsgerror.Text = "Persona no reconocida en la base BioSign."
                        txtrut.Text = ""
                        txtrut.Focus()
                        bExito = False
                    End If
                End If

            End If

            conexionSQL.Dispose()
            conexionSQL = Nothing

            ' On failure, the form stays open so the user can correct the RUT or enter the key.
            If bExito Then
                Me.Close()
            End If

        Catch ex As Exception
            ' Errors from opening the connection or from validation all end here with the same
            ' message, and bEstadoVentana is left unchanged.
            conexionSQL.Dispose()
            conexionSQL = Nothing

            MessageBox.Show("Error de conexion con Autentia.", ".:: BioSign ::.")
        End Try

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        Me.bEstadoVentana = 2

        ' DisplayEjecucion names the display form that launched this dialog, and only that form
        ' gets its ni_Ok indicator shown again.
        If DisplayEjecucion = "MxFr_Display" Then
            frmDisplay.ni_Ok.Visible = True
        End If

        If DisplayEjecucion = "MxFr_Display2" Then
            frmDisplay2.ni_Ok.Visible = True
        End If

        Me.Close()

    End Sub

    Private Sub MxFr_IngresaRut_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' A close that did not come from Aceptar or Cancelar still has -1 here and is treated as a
        ' cancel.
        If Me.bEstadoVentana = -1 Then
            Me.bEstadoVentana = 2

            If DisplayEjecucion = "MxFr_Display" Then
                frmDisplay.ni_Ok.Visible = True
            End If

            If DisplayEjecucion = "MxFr_Display2" Then
                frmDisplay2.ni_Ok.Visible = True
            End If
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding a Boolean. Only the first
    ''' matching, non-deleted row is read.
    ''' </summary>
    Function existe_MarcacionClave(ByVal Rut_Persona As String, ByRef conexionSQL As OleDbConnection)

        Dim Flag_ExisteTarjeta As Boolean = False
        Dim Amodsql As OleDbDataAdapter
        Dim Tabla As DataTable

        Try

            Dim sql As String
            sql = "Select MX01_MARCACIONCLAVE FROM mx01_Personal "
            sql = sql & " Where Mx01_RUT=? And     "
            sql = sql & " FechaEliminacion is null "

            Tabla = New DataTable
            Amodsql = New OleDbDataAdapter(sql, conexionSQL)
            Amodsql.MissingSchemaAction = MissingSchemaAction.AddWithKey

            ' OleDb binds "?" markers by position, so the parameter name is not what matches it to
            ' the query.
            Amodsql.SelectCommand.Parameters.Add("@Mx01_RUT", Rut_Persona)

            Amodsql.Fill(Tabla)
            Amodsql.Dispose()
            Amodsql = Nothing

            If Tabla.Rows.Count > 0 Then
                ' A DBNull value fails the Boolean conversion and lands in the Catch, giving
                ' False; when no row is found, the result is also False.
                Flag_ExisteTarjeta = Tabla.Rows(0).Item("MX01_MARCACIONCLAVE")
            End If

        Catch ex As Exception

            Flag_ExisteTarjeta = False

        End Try

        Tabla = Nothing

        Return Flag_ExisteTarjeta

    End Function

    ''' <summary>
    ''' Clave_Acceso arrives already hashed by Proceso_IngresoMarcacion and is compared directly
    ''' with the stored MX01_PASSWORD. Any non-deleted row matching both values counts as success.
    ''' </summary>
    Function valida_ClaveAcceso(ByVal RUT_Acceso As String, ByVal Clave_Acceso As String, ByRef conexion_SQL As OleDbConnection) As Boolean

        Dim Flag_Exito As Boolean = False
        Dim Amodsql As OleDbDataAdapter
        Dim Tabla As DataTable

        Try

            Dim sql As String

            sql = "Select * From Mx01_Personal "
            sql = sql & " Where MX01_RUT     =? And "
            sql = sql & "       MX01_PASSWORD=? And "
            sql = sql & " FECHAELIMINACION is null   "

            Tabla = New DataTable
            Amodsql = New OleDbDataAdapter(sql, conexion_SQL)
            Amodsql.MissingSchemaAction = MissingSchemaAction.AddWithKey

            ' The parameters must be added in the same order as the "?" markers: RUT first, then
            ' password.
            Amodsql.SelectCommand.Parameters.Add("@MX01_RUT", RUT_Acceso)
            Amodsql.SelectCommand.Parameters.Add("@MX01_PASSWORD", Clave_Acceso)

            Amodsql.Fill(Tabla)
            Amodsql.Dispose()
            Amodsql = Nothing

            If Tabla.Rows.Count > 0 Then
                Flag_Exito = True
            End If

        Catch ex As Exception
            Flag_Exito = False
        End Try

        Tabla = Nothing
        Return Flag_Exito
    End Function

End Class
