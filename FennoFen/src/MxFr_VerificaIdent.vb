' A Windows form that verifies a person from a typed national ID number whose last character is
' the check digit. On accept, the check digit is checked locally, then a "verifica" transaction
' runs through the ZalveNor.Autentia object, which fills the Valida and Nombre fields. The person
' is then reported to the wsMxBiox web service, trying each configured host in turn, and the
' outcome is written to the identification log. bEstadoVentana records how the window ended: 0
' verified, 1 not verified, 2 closed or cancelled, -1 no outcome yet.
Imports MxSincronizacion
Imports MxStdBioSign
Imports ZalveNor
Imports System.Data.OleDb

Public Class MxFr_VerificaIdent
    Inherits System.Windows.Forms.Form

    Public Cerrado As Boolean = False
    ''' <summary>
    ''' Stays -1 until a verification or a close sets it; the Closed handler relies on -1 to detect
    ''' a close with no recorded outcome.
    ''' </summary>
    Public bEstadoVentana As Integer = -1
    ''' <summary>Values of bEstadoVentana that callers compare by name.</summary>
    Public Enum EstadoVentana
        ''' <summary>
        ''' Only value 2 is named here; Ingreso_Autentia sets 0 and 1 as plain numbers.
        ''' </summary>
        Cerrado = 2
    End Enum

    'wsMxBiox ************************
    Private urlWsMxBiox As String = "/webservice/wsMxBiox_20.asmx"
    Private protocolWsMxBiox As String = "http://"
    ''' <summary>
    ''' When not blank it sets the first service URL, but the host loop overwrites the URL before
    ''' every call.
    ''' </summary>
    Public urlBaseMxBiox As String = ""
    'webservice wsMxBiox *************

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click

        Dim CnxOpen As OleDbConnection
        Dim ValBioauth As Integer = 1
        Dim Clave_ext As String = ""
        Dim fecha As String
        Dim hora As String
        fecha = ""
        hora = ""
        Dim errWsMxBiox As Boolean = False
        Dim retWsMxBiox As Boolean = False

        Try

            CnxOpen = New OleDbConnection(strCon)
            CnxOpen.Open()

            'valida el rut
            If ValidaCampo() Then
                ' Ingreso_Autentia returns 0 when verified, 1 for result code 201 and 2 otherwise;
                ' the message near the end is chosen from this value.
                ValBioauth = Me.Ingreso_Autentia
            Else
                Me.lblMsgerror.Visible = True
                Me.lblMsgerror.Text = "Rut no Valido."
                Me.txtrut.Text = ""
                Me.txtrut.Focus()
                ValBioauth = 0
                retWsMxBiox = False
                Exit Sub
            End If

            CnxOpen.Dispose()
            CnxOpen = Nothing

            'persona conocida en el sistema*******************************************
            Dim urlMasterMxBiox As String = ""
            Dim errMasterMxBiox As New MxWs_Biox.wsMxBiox_20
            Dim StdMasterMxBiox As New MxStdBioSign.MxCL_ConfXML(FileConf)

            If Not urlBaseMxBiox.Trim = "" Then
                errMasterMxBiox.Url = protocolWsMxBiox + urlBaseMxBiox + urlWsMxBiox
            End If

            ' Hosts are tried in configuration order. errWsMxBiox is True when a call returned
            ' without an exception, whatever it returned, so the first host that answers ends the
            ' loop. If every host throws, retWsMxBiox keeps False and the log says not
            ' synchronized.
            For Each urlMasterMxBiox In StdMasterMxBiox.HttpColeccion
                Try
                    errMasterMxBiox.Url = protocolWsMxBiox + urlMasterMxBiox + urlWsMxBiox
                    retWsMxBiox = errMasterMxBiox.MxBioSign_Identifica(StdMasterMxBiox.IDCliente, Me.txtrut.Text.Trim, Me.Nombre, Me.Valida, Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
                    errWsMxBiox = True
                Catch exMaster As Exception
                    errWsMxBiox = False
                End Try
                If errWsMxBiox Then Exit For
            Next


            If retWsMxBiox Then
                StdMasterMxBiox.EscribirLogIdentificacion(DirLog, "Persona Sincronizada con base Exitosamente", 1)
            Else
                StdMasterMxBiox.EscribirLogIdentificacion(DirLog, " ** Persona NO Sincronizada ** ", 1)
            End If
            StdMasterMxBiox.EscribirLogIdentificacion(DirLog, "Fecha Cliente: " & Date.Now, 1)
            StdMasterMxBiox.EscribirLogIdentificacion(DirLog, "Fecha Server: " & FechaHoraReal(), 1)
            StdMasterMxBiox.EscribirLogIdentificacion(DirLog, "Nombre: " & Me.Nombre, 1)
            StdMasterMxBiox.EscribirLogIdentificacion(DirLog, "Rut: " & Me.txtrut.Text.Trim, 1)
            ' Valida holds the Autentia result code, so only code 0 is logged as "Si".
            StdMasterMxBiox.EscribirLogIdentificacion(DirLog, "Es Valido en Autentia: " & IIf(Me.Valida = 0, "Si", "No"), 1)


            If ValBioauth = 0 Then
                Me.lblMsgerror.Text = "Persona Reconocida Correctamente"
            Else
                If ValBioauth = 1 Then
                    Me.lblMsgerror.Text = "Operacion Cancelada"
                Else
                    Me.lblMsgerror.Text = "Validaciòn Incorrecta"
                End If
            End If
            StdMasterMxBiox = Nothing
        Catch ex As Exception
            If Not CnxOpen Is Nothing Then
                CnxOpen.Dispose()
            End If
            CnxOpen = Nothing
            Me.lblMsgerror.Text = "Error de conexion con Autentia."

        End Try

    End Sub

    Private Function ValidaCampo() As Boolean
        Dim NuevoRut As String = ""
        Dim Digito As String = ""
        Dim Rut As String = ""

        ValidaCampo = True

        ' Empty input fails before any substring is taken; a one-character input gives an empty
        ' number part.
        If Me.txtrut.Text.Trim = "" Then
            Me.lblMsgerror.Visible = True
            ValidaCampo = False
        Else
            NuevoRut = Me.txtrut.Text.Trim
            ' For "12345678K", Rut is "12345678" and Digito is "K".
            Rut = Microsoft.VisualBasic.Left(NuevoRut, NuevoRut.Length - 1)
            Digito = Microsoft.VisualBasic.Right(NuevoRut, 1)
            If Verificador_Rut(Rut, Digito) Then
                Me.lblMsgerror.Visible = False
                ValidaCampo = True
            Else
                ' The same number part is retried with "K" as the digit, so the input passes if
                ' either the typed final character or "K" is accepted.
                NuevoRut = ""
                NuevoRut = Me.txtrut.Text.Trim
                Rut = Microsoft.VisualBasic.Left(NuevoRut, NuevoRut.Length - 1)
                Digito = "K"
                If Verificador_Rut(Rut, Digito) Then
                    Me.lblMsgerror.Visible = False
                    ValidaCampo = True
                Else
                    Me.lblMsgerror.Visible = True
                    ValidaCampo = False
                End If
            End If
        End If

    End Function


    ''' <summary>
    ''' Looks the number up through MxCL_Personal.Existe_Rut over the caller's connection.
    ''' </summary>
    Private Function valida_Rut(ByVal StrRut As String, ByRef obx_Conexion As OleDbConnection) As Boolean

        Dim claseAcceso As MxCL_Personal

        claseAcceso = New MxCL_Personal(obx_Conexion)
        valida_Rut = claseAcceso.Existe_Rut(StrRut)
        claseAcceso = Nothing

    End Function

    Private Valida As Integer = 1
    Private Nombre As String = ""

    Private Function Ingreso_Autentia() As Integer

        Valida = 1
        Nombre = ""
        Dim Rut, DV As String
        Dim Resultado As Integer

        ' Same split as ValidaCampo: for "12345678K", Rut is "12345678" and DV is "K".
        Rut = Me.txtrut.Text.Trim.Substring(0, Me.txtrut.Text.Trim.Length - 1)
        DV = Me.txtrut.Text.Trim.Substring(Me.txtrut.Text.Trim.Length - 1, 1)

        ' The Autentia object is created on first use and reused by later calls.
        If IsNothing(pAutentia) Then
            pAutentia = New ZalveNor.Autentia
        End If

        ' Parameters are addressed by position in this list: 1 Rut, 2 DV, 3 Erc, 8 oNombres.
        pAutentia.ParamsInit("Rut,DV,Erc,ErcDesc,NroAudit,oRut,oDV,oNombres,oApPaterno,oApMaterno")

        pAutentia.ParamsSet(1, Rut)
        pAutentia.ParamsSet(2, DV)

        Resultado = pAutentia.Transaccion2("verifica")
        Valida = pAutentia.ParamsGet(3)
        Nombre = pAutentia.ParamsGet(8)

        ' An Erc of "0" means verified, and only then is the typed number stored in Rut_Persona.
        If pAutentia.ParamsGet(3) = "0" Then
            bEstadoVentana = 0
            Rut_Persona = Me.txtrut.Text.Trim
            Me.lblMsgerror.Visible = True
            Ingreso_Autentia = 0
            Me.lblMsgerror.Text = ""

        Else
            bEstadoVentana = 1
            ' Code 201 gives 1, which the click handler shows as a cancelled operation.
            If pAutentia.ParamsGet(3) = 201 Then
                Me.lblMsgerror.Visible = True
                Ingreso_Autentia = 1
            Else
                Me.lblMsgerror.Visible = True
                Ingreso_Autentia = 2
            End If
        End If

    End Function

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ' Before closing, it makes ni_Ok visible on whichever display form DisplayEjecucion names.
        bEstadoVentana = EstadoVentana.Cerrado
        If DisplayEjecucion = "MxFr_Display" Then
            frmDisplay.ni_Ok.Visible = True
        End If
        If DisplayEjecucion = "MxFr_Display2" Then
            frmDisplay2.ni_Ok.Visible = True
        End If
        Me.Close()
    End Sub

    Private Sub MxFr_VerificaIdent_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        ' Only a close with no recorded outcome is marked as closed and signalled to the display
        ' form; an earlier verification or cancel keeps its value.
        If bEstadoVentana = -1 Then
            bEstadoVentana = EstadoVentana.Cerrado
            If DisplayEjecucion = "MxFr_Display" Then
                frmDisplay.ni_Ok.Visible = True
            End If
            If DisplayEjecucion = "MxFr_Display2" Then
                frmDisplay2.ni_Ok.Visible = True
            End If
            Me.Close()
        End If

    End Sub
End Class
