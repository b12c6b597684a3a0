Imports System.Data
Imports System.Math
Imports MxStdBioSign.wsMxBiox

Public Class MxCl_Validar
    Public Id_Perfil As Long
    Public Id_Sucursal As Long
    Public urlBaseMxBiox As String = ""
    Public NpuntoU As String  'envia el numero del punto de atencion
    Public Rut As String  'rut del Cliente
    Public PassClienteU As String
    Dim URLdePagina As String = "/webservice/wsMxBiox_30.asmx"
    Public bWsParametro As Boolean = False
    ''' <summary>
    ''' The point number and password are sent with every validation request.
    ''' </summary>
    Public Sub New(ByVal idpunto As String, ByVal pass As String)
        NpuntoU = idpunto
        PassClienteU = pass
    End Sub

    ''' <summary>
    ''' Hashes Clave with MD5 as a hexadecimal string and sends it with the point credentials. Any
    ''' row in the first returned table counts as valid and sets Id_Perfil and Id_Sucursal. With no
    ''' declared type the result is an Object: True or False normally, and 3 on any exception.
    ''' </summary>
    Public Function Validar_UsuarioServidor(ByVal Id_Cliente As Long, ByVal Id_Usuario As String, ByVal Clave As String)

        Try
            Dim Valido As Boolean = False
            Dim ClaveEncriptado As String
            ClaveEncriptado = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(Clave, "MD5")
            Dim Datos As DataSet
            Dim MxBx As New wsMxBiox.wsMxBiox_30
            Datos = New DataSet
            ' The web service proxy keeps its built-in URL unless urlBaseMxBiox is non-blank.
            If urlBaseMxBiox.Trim <> "" Then MxBx.Url = Me.urlBaseMxBiox

            Datos = MxBx.MxBiox_ValidarUsuario(Id_Cliente, Id_Usuario, ClaveEncriptado, Me.NpuntoU, Me.PassClienteU)

            MxBx.Dispose()
            MxBx = Nothing

            If Datos.Tables.Count > 0 Then
                If Datos.Tables(0).Rows.Count > 0 Then
                    Valido = True
                    Id_Perfil = CLng(Datos.Tables(0).Rows(0).Item("MX20_ID"))
                    Id_Sucursal = CLng(Datos.Tables(0).Rows(0).Item("MX11_ID"))

                End If

            End If
            Return (Valido)

        Catch ex As Exception
            Return (3)
        End Try

    End Function

    ''' <summary>
    ''' Checks a modulus 11 check digit. Digits are weighted 2 to 7 from the right, cycling back to
    ''' 2, and 11 minus the remainder gives the digit, with 11 becoming 0 and 10 becoming K. For
    ''' example, 12345678 sums to 138, and 138 Mod 11 is 6, so the digit is 5. rut must convert with
    ''' CInt, and the comparison ignores case.
    ''' </summary>
    Public Function Valida_Rut(ByVal rut As String, ByVal dig As String) As Boolean
        Dim digito As String
        Dim i As Integer
        Dim pFactor As String
        Dim num As Integer = CInt(rut)
        Dim fTotal As String
        Dim rutInvertido As String = StrReverse(CStr(num))
        Dim dv As String
        pFactor = CStr(2)
        'Loop que cicla en las unidades de miles de cientos.. etc. de derecha a izquierda
        For i = 1 To Len(rutInvertido)
            If CDbl(pFactor) > 7 Then
                pFactor = CStr(2)
            End If
            fTotal = CStr(CDbl(pFactor) * CDbl(Mid(rutInvertido, i, 1)) + CDbl(fTotal))
            pFactor = CStr(CDbl(pFactor) + 1)
        Next
        ' Mod binds tighter than subtraction, so this is 11 minus the remainder.
        dv = CStr(11 - CDbl(fTotal) Mod 11)

        If CDbl(dv) = 11 Then
            digito = "0"
        ElseIf CDbl(dv) = 10 Then
            digito = "K"

        Else
            digito = dv
        End If
        If UCase(dig) = UCase(digito) Then
            Valida_Rut = True
        Else
            Valida_Rut = False
        End If
    End Function

End Class
