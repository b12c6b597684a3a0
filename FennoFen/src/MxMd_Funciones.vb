' Shared helpers. They look up a person's id on several configured web-service hosts, repair event
' records whose MX01_ID holds their own assignment id, serialize a date to XML and test the check
' digit of a Rut. Trae_IdPersonal drives Busca_Server_idPersonal over the hosts in order.
' Corrigue_RegEventos opens and closes its own connection built from Mx_Def_Generales.strCon and
' logs each stage.
Imports System.Web.Services
Imports System.Data.OleDb
Module MxMd_Funciones
    ''' <summary>
    ''' Any exception, such as an unreachable host or a service fault, is mapped to "-1", which
    ''' Trae_IdPersonal treats as a cue to try the next host.
    ''' </summary>
    Private Function Busca_Server_idPersonal(ByVal Rut As String, ByVal IdCliente As String, ByVal HTTPXML As String) As String
        Try
            Dim idPersonal As String
            Dim manejadores As New MxWs_Personal.MxWs_Personal
            manejadores.Url = "http://" & HTTPXML & "/WebService/MxWs_Personal.asmx"
            idPersonal = manejadores.Existe_Persona(Rut, IdCliente, _
             Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
            Return idPersonal
        Catch ex As Exception
            Return "-1"
        End Try
    End Function
    ''' <summary>
    ''' Tries the hosts stored under keys HTTP1 to HTTP4, in that order, and returns the first
    ''' answer other than "-1". A host that itself answers "-1" counts as a failure. With no As
    ''' clause the result is Object: the id string on success, or the Integer 0 when all four fail.
    ''' </summary>
    Public Function Trae_IdPersonal(ByVal PathXML As String, ByVal Rut As String, ByVal IdCliente As String)
        Dim Flag As Integer = 0
        Dim Barrido As Integer = 1
        Dim idPersonal As String
        Do Until Barrido = 5
            idPersonal = Busca_Server_idPersonal(Rut, IdCliente, ExtraerValoresXML(PathXML, "HTTP" & Barrido.ToString))

            If idPersonal <> "-1" Then
                Flag = 1
                Exit Do
            End If
            Barrido = Barrido + 1
        Loop
        If Flag = 0 Then
            Return 0
        Else
            Return idPersonal
        End If

    End Function
    ''' <summary>
    ''' Open is outside the Try, so a connection failure propagates to the caller. The fixed cutoff
    ''' Fecha limits the search to events with a real timestamp on or after it.
    ''' </summary>
    Public Sub Corrigue_RegEventos(ByVal fechaActualizacion As Date)
        Dim CnBase As New OleDb.OleDbConnection
        Dim DtpBase As OleDbDataAdapter
        Dim Dta As New DataTable
        Dim Fecha As Date = CDate("08/10/2008 00:00:00")
        Dim Doc As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        CnBase.ConnectionString = Mx_Def_Generales.strCon   'Conexion
        CnBase.Open()

        Doc.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
        Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se procede con el patch de correccion de RegEvento", 1)

        Try 'Busca los registros con problemas
            Dim SQLConsulta As String = ""
            SQLConsulta += "SELECT " & "MX01_ID" & "," & "MX10_ID" & "			"
            SQLConsulta += "FROM " & "MX10_ASIGNACIONTURNO" & "		"
            SQLConsulta += "WHERE " & "MX10_ASIGNACIONTURNO.MX10_ID IN ( "
            SQLConsulta += "SELECT  " & "MX13_REG_EVENTO.MX10_ASIGTURNO" & "  "
            SQLConsulta += "FROM " & "MX13_REG_EVENTO" & "			"
            ' Picks assignments whose MX10_ID appears as MX10_ASIGTURNO on an event whose MX01_ID
            ' equals that same value and whose real timestamps include one at or after the cutoff.
            ' Each result pairs the assignment id with the assignment's own MX01_ID.
            SQLConsulta += "WHERE " & "(MX13_REG_EVENTO.MX13_FH1_REAL>=? "
            SQLConsulta += "OR MX13_REG_EVENTO.MX13_FH2_REAL>=? OR "
            SQLConsulta += "MX13_REG_EVENTO.MX13_FH3_REAL>=?) "
            SQLConsulta += "AND (MX13_REG_EVENTO.MX10_ASIGTURNO<>0 or MX13_REG_EVENTO.MX10_ASIGTURNO<>null) "
            SQLConsulta += "and MX13_REG_EVENTO.MX10_ASIGTURNO=MX13_REG_EVENTO.MX01_ID) "
            DtpBase = New OleDbDataAdapter(SQLConsulta, CnBase)
            ' OleDb binds ? markers by position, not by name, so these parameters must be added in
            ' the order the markers appear.
            DtpBase.SelectCommand.Parameters.Add("@MX13_FH1_REAL", Fecha)
            DtpBase.SelectCommand.Parameters.Add("@MX13_FH2_REAL", Fecha)
            DtpBase.SelectCommand.Parameters.Add("@MX13_FH3_REAL", Fecha)
            DtpBase.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DtpBase.Fill(Dta)

            If Dta.Rows.Count > 0 Then 'Si encuentra registros para corregir
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se encontraron " & Dta.Rows.Count & " Registros Dañados", 1)
                Dim cont As Integer = 0
                Dim dt As New DataTable
                Dim row As DataRow
                Dim Sql As String
                Dim Rz As OleDbCommand
                ' Each row's update has its own Try, so one failure is logged and the loop
                ' continues. cont counts only successful updates.
                For Each row In Dta.Rows 'Recorre todos los registros
                    Try
                        Sql = ""
                        Sql += " UPDATE " & "MX13_REG_EVENTO" & " "
                        ' Rewrites MX01_ID on every event carrying that assignment and stamps
                        ' FECHAACTUALIZACION with the caller's date, typed as OleDbType.Date.
                        Sql += " SET " & "MX13_REG_EVENTO.MX01_ID" & " = " & "?" & " , " & "MX13_REG_EVENTO.FECHAACTUALIZACION" & " = ?"
                        Sql += " WHERE " & "MX13_REG_EVENTO.MX10_ASIGTURNO" & "= ?"
                        Rz = New OleDbCommand(Sql, CnBase)
                        Rz.Parameters.Add("@MX01_ID", row("MX01_ID"))
                        Rz.Parameters.Add("@FECHAACTUALIZACION", fechaActualizacion).OleDbType = OleDbType.Date
                        Rz.Parameters.Add("@MX10_ASIGTURNO", row("MX10_ID"))
                        Rz.ExecuteNonQuery()
                        cont = cont + 1
                        Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se repararon " & cont & " de los " & Dta.Rows.Count & " Registros Dañados", 1)
                        Doc.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
                    Catch ex As Exception
                        Doc.EscribirLog(Mx_Def_Generales.DirLog, "ERROR existio un problema en la actualizacion", 1)
                        Doc.EscribirLog(Mx_Def_Generales.DirLog, ex.Message, 1)
                        Doc.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
                    End Try
                Next
            Else 'Si no encuentra registros con problemas
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "No se encontraron registros a corregir ", 1)
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
            End If
        Catch ex As Exception 'Si hubo problemas en la consulta
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "ERROR ocurrio un problema en la consulta de regevent en access", 1)
            Doc.EscribirLog(Mx_Def_Generales.DirLog, ex.Message, 1)
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "**************************************************", 1)
        End Try
        CnBase.Close()
        CnBase = Nothing
    End Sub
    ''' <summary>
    ''' Returns the whole XML of a one-row DataSet, not bare date text. The output has the default
    ''' NewDataSet root holding a Date element with a Date child, whose value DataSet writes in XML
    ''' date-time form.
    ''' </summary>
    Public Function Fecha_Str(ByVal FechaHora As Date) As String
        Dim Dta As New DataTable
        Dim Col As New DataColumn
        Dim DST As New DataSet
        Dim Fila As DataRow
        Dim Sw As New System.IO.StringWriter()
        Dta.TableName = "Date"
        Col.ColumnName = "Date"
        Col.DataType = System.Type.GetType("System.DateTime")
        Dta.Columns.Add(Col)
        Fila = Dta.NewRow()
        Fila("Date") = FechaHora
        Dta.Rows.Add(Fila)
        DST.Tables.Add(Dta)
        DST.WriteXml(Sw)
        Return Sw.ToString
    End Function
    ''' <summary>
    ''' Computes the check digit of rut and compares it with dig, ignoring case. Digits are read
    ''' from the right with weights 2 through 7, repeating, and summed; 11 minus the sum mod 11
    ''' gives the digit, with 11 written as "0" and 10 as "K". For rut "12": 2*2 + 1*3 = 7, and 11 -
    ''' 7 = 4, so only dig "4" passes.
    ''' </summary>
    Public Function Verificador_Rut(ByVal rut As String, ByVal dig As String) As Boolean
        Try
            Dim suma, aux As String
            Dim x As Integer
            Dim multiplicador As String
            Dim numero As Integer
            Dim caracteres As String
            Dim digito As String

            ' CInt drops leading zeros. Non-numeric or too-large input throws, and the Catch
            ' returns False.
            numero = CInt(rut)

            caracteres = StrReverse(numero)
            multiplicador = 2
            For x = 1 To Len(caracteres)
                If multiplicador > 7 Then
                    multiplicador = 2
                End If

                suma = multiplicador * Mid(caracteres, x, 1) + suma
                multiplicador = multiplicador + 1
            Next

            aux = 11 - (suma Mod 11)
            If aux = 11 Then
                digito = "0"
            ElseIf aux = 10 Then
                digito = "K"
            Else
                digito = aux
            End If

            If dig.ToLower = digito.ToLower Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try


    End Function
 

End Module
