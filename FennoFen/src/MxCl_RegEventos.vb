' Reads, writes and purges rows of the mx13_reg_evento table through one OleDb connection that the
' caller supplies. traer_RegEventos loads one row or the whole table. agregar_RegEventos updates a
' row when it gets an id, merging the arguments with the stored values, and otherwise inserts a
' new row, each inside its own transaction. traer_ultimoReg finds a person's newest open row, and
' Elimina_RegEventos_Antiguos deletes rows whose fechaactualizacion falls before a cutoff. The
' writes stamp fechaactualizacion from the public Fecha_Server field, and the purge filters on
' that same column, so the value a caller puts in Fecha_Server controls which rows a later purge
' removes.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Data
Public Class MxCl_RegEventos
    ''' <summary>
    ''' Holds the caller's connection. No method here opens, closes or disposes it. The add paths
    ''' call BeginTransaction, so the connection must already be open before agregar_RegEventos is
    ''' called.
    ''' </summary>
    Dim objConeccion As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' Set once when the object is built. Going through Now.ToString and back to Date under Option
    ''' Strict Off drops the fractional seconds. It is public, so callers can replace it before a
    ''' write. Inserts store it as is, and updates store it plus one minute.
    ''' </summary>
    Public Fecha_Server As Date = Now.ToString
    ''' <summary>
    ''' Picks the branch used when fechaactualizacion is stamped in agregar_RegEventos.
    ''' </summary>
    Public FechaHoraServer As Boolean = True

    ''' <summary>
    ''' Keeps only a reference to the connection. Every later call uses this same connection object.
    ''' </summary>
    Sub New(ByRef coneccionSQL As OleDbConnection)
        objConeccion = coneccionSQL
    End Sub

    ''' <summary>
    ''' Returns every row when Id_RegEventos is 0 or negative. Otherwise it returns the matching
    ''' row, or an empty table when the id does not exist.
    ''' </summary>
    Function traer_RegEventos(Optional ByVal Id_RegEventos As Long = 0) As DataTable
        Dim objAdaptador As OleDbDataAdapter
        Dim TablaTemp As New DataTable
        Dim strSql As String = "Select * From mx13_reg_evento "
        If Id_RegEventos > 0 Then
            ' OleDb binds the ? placeholder by position, so the parameter added below fills it no
            ' matter what name it has.
            strSql = strSql & " Where mx13_Id=?"
        End If
        objAdaptador = New OleDbDataAdapter(strSql, objConeccion)
        With objAdaptador
            ' AddWithKey copies the table's primary key into the DataTable schema along with the
            ' columns.
            .MissingSchemaAction = MissingSchemaAction.AddWithKey
            If Id_RegEventos > 0 Then
                .SelectCommand.Parameters.Add("@mx13_Id", Id_RegEventos)
            End If
            ' Fill opens and closes the connection itself if it is closed, so reads also work on a
            ' connection that has not been opened.
            .Fill(TablaTemp)
        End With
        objAdaptador.Dispose()
        objAdaptador = Nothing
        Return TablaTemp
    End Function

    ''' <summary>
    ''' Returns the row id written, or 0 when nothing was written. That happens when the update id
    ''' is not found, when the statement fails and is rolled back, or when the insert is skipped as
    ''' a duplicate. On update, a zero numeric argument, a blank string or a Nothing date keeps the
    ''' stored value, and Reg_Cerrado and Reg_Corregido use -1 for "keep". On insert, the same
    ''' defaults become NULL.
    ''' </summary>
    Function agregar_RegEventos(Optional ByVal Id_RegEventos As Long = 0, Optional ByVal Id_Cliente As Double = 0, Optional ByVal Id_Turno As Double = 0, Optional ByVal Id_Sucursal As Double = 0, Optional ByVal Id_Empresa As Double = 0, Optional ByVal Id_AsigTurno As Double = 0, Optional ByVal Id_Persona As Double = 0, Optional ByVal FH1 As Object = Nothing, Optional ByVal FH2 As Object = Nothing, Optional ByVal FH3 As Object = Nothing, Optional ByVal FH4 As Object = Nothing, Optional ByVal FH1_Real As Object = Nothing, Optional ByVal FH2_Real As Object = Nothing, Optional ByVal FH3_Real As Object = Nothing, Optional ByVal FH4_Real As Object = Nothing, Optional ByVal FH1_Turno As Object = Nothing, Optional ByVal FH2_Turno As Object = Nothing, Optional ByVal FH3_Turno As Object = Nothing, Optional ByVal FH4_Turno As Object = Nothing, Optional ByVal Min_Extras As Long = 0, Optional ByVal Min_Trabajadas As Long = 0, Optional ByVal Min_Atraso As Long = 0, Optional ByVal Min_Ausentes As Long = 0, Optional ByVal Reg_Cerrado As Long = -1, Optional ByVal Usuario_Corrige As String = "", Optional ByVal Reg_Corregido As Long = -1, Optional ByVal Observacion As String = "", Optional ByVal Id_Punto As Long = 0, Optional ByVal Fecha_Eliminacion As Object = Nothing, Optional ByVal Id_Servidor As Double = 0, Optional ByVal Presencia As Long = 0) As Double
        Dim IdResultado As Long
        Dim objComando As System.Data.OleDb.OleDbCommand
        Dim objAdaptador As OleDbDataAdapter
        Dim TablaTemp As DataTable
        Dim objTrans As OleDbTransaction
        Dim strSqlIns As String
        ' A non-zero id selects the update path. Any other value falls through to the insert path.
        If Id_RegEventos <> 0 Then         ' update
            TablaTemp = New DataTable
            ' The current row is read before BeginTransaction is called. An OleDb command run on a
            ' connection with a pending transaction must join that transaction, and this read does
            ' not.
            TablaTemp = traer_RegEventos(Id_RegEventos)
            ' An unknown id skips all writing, so IdResultado stays 0.
            If TablaTemp.Rows.Count > 0 Then
                ' The ? markers are bound by position. Each Parameters.Add below must follow
                ' exactly this column order, ending with mx13_id for the WHERE clause. Reordering
                ' either side silently writes values into the wrong columns.
                strSqlIns = " Update mx13_Reg_Evento " & _
                             " Set mx00_idcliente=?, " & _
                             " mx04_idturno=?, " & _
                             " mx07_idsucursal=?, " & _
                             " mx06_idempresa=?,  " & _
                             " mx10_asigturno=?,  " & _
                             " mx01_id=?, " & _
                             " mx13_fh1=?, " & _
                             " mx13_fh2=?, " & _
                             " mx13_fh3=?, " & _
                             " mx13_fh4=?, " & _
                             " mx13_fh1_real=?, " & _
                             " mx13_fh2_real=?, " & _
                             " mx13_fh3_real=?, " & _
                             " mx13_fh4_real=?, " & _
                             " mx13_fh1_turno=?, " & _
                             " mx13_fh2_turno=?, " & _
                             " mx13_fh3_turno=?, " & _
                             " mx13_fh4_turno=?, " & _
                             " mx13_min_extras=?, " & _
                             " mx13_min_trabajados=?, " & _
                             " mx13_min_atraso=?, " & _
                             " mx13_min_ausente=?, " & _
                             " mx13_regcerrado=?, " & _
                             " mx13_usuariocorregido=?, " & _
                             " mx13_regcorregido=?, " & _
                             " mx13_observacion=?, " & _
                             " mx05_id=?, " & _
                             " fechaeliminacion=?, " & _
                             " fechaactualizacion=?, " & _
                             " id_servidor=? " & _
                             " Where mx13_id=? "

                ' An exception rolls the transaction back and is swallowed, so the caller sees
                ' only a return value of 0.
                Try
                    objTrans = objConeccion.BeginTransaction
                    objComando = New OleDbCommand(strSqlIns, objConeccion, objTrans)

                    ' Zero means "keep the stored value". Because of this, the update path cannot
                    ' set these id columns to 0: a passed 0 keeps whatever is stored, including
                    ' NULL.
                    If Id_Cliente = 0 Then
                        objComando.Parameters.Add("mx00_idcliente", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx00_idcliente")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx00_idcliente")))
                    Else
                        objComando.Parameters.Add("mx00_idcliente", Id_Cliente)
                    End If

                    If Id_Turno = 0 Then
                        objComando.Parameters.Add("mx04_idturno", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx04_idturno")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx04_idturno")))
                    Else
                        objComando.Parameters.Add("mx04_idturno", Id_Turno)
                    End If

                    If Id_Sucursal = 0 Then
                        objComando.Parameters.Add("mx07_idsucursal", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx07_idsucursal")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx07_idsucursal")))
                    Else
                        objComando.Parameters.Add("mx07_idsucursal", Id_Sucursal)
                    End If

                    If Id_Empresa = 0 Then
                        objComando.Parameters.Add("mx06_idempresa", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx06_idempresa")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx06_idempresa")))
                    Else
                        objComando.Parameters.Add("mx06_idempresa", Id_Empresa)
                    End If

                    ' When no assignment id is passed and Presencia equals
                    ' tipo_personal.Presencia, a NULL stored value is written back as 0. For any
                    ' other Presencia it stays NULL.
                    If Id_AsigTurno = 0 Then
                        If Presencia = tipo_personal.Presencia Then
                            objComando.Parameters.Add("mx10_asigturno", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx10_asigturno")) = True, 0, TablaTemp.Rows(0).Item("mx10_asigturno")))
                        Else
                            objComando.Parameters.Add("mx10_asigturno", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx10_asigturno")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx10_asigturno")))
                        End If
                    Else
                        objComando.Parameters.Add("mx10_asigturno", Id_AsigTurno)
                    End If

                    If Id_Persona = 0 Then
                        objComando.Parameters.Add("mx01_id", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx01_id")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx01_id")))
                    Else
                        objComando.Parameters.Add("mx01_id", Id_Persona)
                    End If


                    ' Merges the argument with the stored column. A Nothing argument takes the
                    ' stored date, and a stored NULL turns back into Nothing, which the next
                    ' branch writes as DBNull. For example, FH1 Nothing with a stored 08:00
                    ' rewrites 08:00, while a passed 09:00 replaces it.
                    FH1 = IIf(FH1 Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh1")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh1")), FH1)
                    If FH1 Is Nothing Then
                        objComando.Parameters.Add("mx13_fh1", DBNull.Value)
                    Else
                        ' Setting OleDbType.Date after Add makes the provider send the value as a
                        ' date, not as whatever type it infers from the Object.
                        objComando.Parameters.Add("mx13_fh1", FH1).OleDbType = OleDbType.Date
                    End If

                    FH2 = IIf(FH2 Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh2")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh2")), FH2)
                    If FH2 Is Nothing Then
                        objComando.Parameters.Add("mx13_fh2", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh2", FH2).OleDbType = OleDbType.Date
                    End If

                    FH3 = IIf(FH3 Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh3")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh3")), FH3)
                    If FH3 Is Nothing Then
                        objComando.Parameters.Add("mx13_fh3", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh3", FH3).OleDbType = OleDbType.Date
                    End If

                    FH4 = IIf(FH4 Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh4")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh4")), FH4)
                    If FH4 Is Nothing Then
                        objComando.Parameters.Add("mx13_fh4", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh4", FH4).OleDbType = OleDbType.Date
                    End If

                    FH1_Real = IIf(FH1_Real Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh1_real")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh1_real")), FH1_Real)
                    If FH1_Real Is Nothing Then
                        objComando.Parameters.Add("mx13_fh1_real", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh1_real", FH1_Real).OleDbType = OleDbType.Date
                    End If

                    FH2_Real = IIf(FH2_Real Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh2_Real")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh2_real")), FH2_Real)
                    If FH2_Real Is Nothing Then
                        objComando.Parameters.Add("mx13_fh2_real", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh2_real", FH2_Real).OleDbType = OleDbType.Date
                    End If

                    FH3_Real = IIf(FH3_Real Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh3_real")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh3_real")), FH3_Real)
                    If FH3_Real Is Nothing Then
                        objComando.Parameters.Add("mx13_fh3_real", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh3_real", FH3_Real).OleDbType = OleDbType.Date
                    End If

                    FH4_Real = IIf(FH4_Real Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh4_real")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh4_Real")), FH4_Real)
                    If FH4_Real Is Nothing Then
                        objComando.Parameters.Add("mx13_fh4_real", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh4_Real", FH4_Real).OleDbType = OleDbType.Date
                    End If

                    FH1_Turno = IIf(FH1_Turno Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh1_turno")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh1_turno")), FH1_Turno)
                    If FH1_Turno Is Nothing Then
                        objComando.Parameters.Add("mx13_fh1_turno", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh1_turno", FH1_Turno).OleDbType = OleDbType.Date
                    End If

                    FH2_Turno = IIf(FH2_Turno Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh2_turno")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh2_turno")), FH2_Turno)
                    If FH2_Turno Is Nothing Then
                        objComando.Parameters.Add("mx13_fh2_turno", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh2_turno", FH2_Turno).OleDbType = OleDbType.Date
                    End If

                    FH3_Turno = IIf(FH3_Turno Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh3_turno")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh3_turno")), FH3_Turno)
                    If FH3_Turno Is Nothing Then
                        objComando.Parameters.Add("mx13_fh3_turno", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh3_turno", FH3_Turno).OleDbType = OleDbType.Date
                    End If

                    FH4_Turno = IIf(FH4_Turno Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_fh4_turno")) = True, Nothing, TablaTemp.Rows(0).Item("mx13_fh4_turno")), FH4_Turno)
                    If FH4_Turno Is Nothing Then
                        objComando.Parameters.Add("mx13_fh4_turno", DBNull.Value)
                    Else
                        objComando.Parameters.Add("mx13_fh4_turno", FH4_Turno).OleDbType = OleDbType.Date
                    End If

                    ' As with the ids, a minute count of 0 keeps the stored value. Passing 0
                    ' cannot clear or zero a stored count here.
                    If Min_Extras = 0 Then
                        objComando.Parameters.Add("mx13_min_extras", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_min_extras")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx13_min_extras")))
                    Else
                        objComando.Parameters.Add("mx13_min_extras", Min_Extras)
                    End If

                    If Min_Trabajadas = 0 Then
                        objComando.Parameters.Add("mx13_min_trabajados", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_min_trabajados")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx13_min_trabajados")))
                    Else
                        objComando.Parameters.Add("mx13_min_trabajados", Min_Trabajadas)
                    End If

                    If Min_Atraso = 0 Then
                        objComando.Parameters.Add("mx13_min_atraso", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_min_atraso")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx13_min_atraso")))
                    Else
                        objComando.Parameters.Add("mx13_min_atraso", Min_Atraso)
                    End If

                    If Min_Ausentes = 0 Then
                        objComando.Parameters.Add("mx13_min_ausente", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_min_ausente")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx13_min_ausente")))
                    Else
                        objComando.Parameters.Add("mx13_min_ausente", Min_Ausentes)
                    End If

                    ' For these two flags, -1 means keep the stored value. Any other value,
                    ' including 0, is written as given. The stored value is converted to Integer,
                    ' so a value that cannot be converted throws, and the whole update rolls back.
                    If Reg_Cerrado = -1 Then
                        If IsDBNull(TablaTemp.Rows(0).Item("mx13_regcerrado")) = True Then
                            objComando.Parameters.Add("mx13_regcerrado", DBNull.Value).OleDbType = OleDbType.BigInt
                        Else
                            objComando.Parameters.Add("mx13_regcerrado", IIf(CType(TablaTemp.Rows(0).Item("mx13_regcerrado"), Integer) = 0, 0, CType(TablaTemp.Rows(0).Item("mx13_regcerrado"), Integer))).OleDbType = OleDbType.BigInt
                        End If
                    Else
                        objComando.Parameters.Add("mx13_regcerrado", CInt(Reg_Cerrado)).OleDbType = OleDbType.BigInt
                    End If

                    ' Whitespace-only text counts as blank and keeps the stored user.
                    If Usuario_Corrige.Trim = "" Then
                        objComando.Parameters.Add("mx13_usuariocorregido", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_usuariocorregido")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx13_usuariocorregido")))
                    Else
                        objComando.Parameters.Add("mx13_usuariocorregido", Usuario_Corrige)
                    End If

                    If Reg_Corregido = -1 Then
                        If IsDBNull(TablaTemp.Rows(0).Item("mx13_regcorregido")) = True Then
                            objComando.Parameters.Add("mx13_regcorregido", DBNull.Value).OleDbType = OleDbType.BigInt
                        Else
                            objComando.Parameters.Add("mx13_regcorregido", IIf(CType(TablaTemp.Rows(0).Item("mx13_regcorregido"), Integer) = 0, 0, CType(TablaTemp.Rows(0).Item("mx13_regcorregido"), Integer))).OleDbType = OleDbType.BigInt
                        End If
                    Else
                        objComando.Parameters.Add("mx13_regcorregido", CInt(Reg_Corregido)).OleDbType = OleDbType.BigInt
                    End If

                    If Observacion.Trim = "" Then
                        ' A stored NULL observation is written back as an empty string, not as
                        ' NULL.
                        objComando.Parameters.Add("mx13_observacion", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx13_observacion")) = True, "", TablaTemp.Rows(0).Item("mx13_observacion")))
                    Else
                        objComando.Parameters.Add("mx13_observacion", Observacion)
                    End If

                    If Id_Punto = 0 Then
                        objComando.Parameters.Add("mx05_id", IIf(IsDBNull(TablaTemp.Rows(0).Item("mx05_id")) = True, DBNull.Value, TablaTemp.Rows(0).Item("mx05_id")))
                    Else
                        objComando.Parameters.Add("mx05_id", Id_Punto)
                    End If

                    ' Uses the same merge rule as the FH dates. Passing Nothing keeps an existing
                    ' deletion date, so this path cannot clear fechaeliminacion.
                    Fecha_Eliminacion = IIf(Fecha_Eliminacion Is Nothing, IIf(IsDBNull(TablaTemp.Rows(0).Item("fechaeliminacion")) = True, Nothing, TablaTemp.Rows(0).Item("fechaeliminacion")), Fecha_Eliminacion)
                    If Fecha_Eliminacion Is Nothing Then
                        objComando.Parameters.Add("fechaeliminacion", DBNull.Value)
                    Else
                        objComando.Parameters.Add("fechaeliminacion", Fecha_Eliminacion).OleDbType = OleDbType.Date
                    End If

                    'fechaactualizacion
                    If FechaHoraServer Then
                        ' Updates stamp Fecha_Server plus one minute. For example, if Fecha_Server
                        ' is 10:00:00, an insert stores 10:00:00 and a later update by the same
                        ' object stores 10:01:00.
                        objComando.Parameters.Add("fechaactualizacion", Fecha_Server.AddMinutes(1)).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("fechaactualizacion", Fecha_Server.AddMinutes(1)).OleDbType = OleDbType.Date
                    End If

                    If Id_Servidor = 0 Then
                        objComando.Parameters.Add("id_servidor", IIf(IsDBNull(TablaTemp.Rows(0).Item("id_servidor")) = True, DBNull.Value, TablaTemp.Rows(0).Item("id_servidor")))
                    Else
                        objComando.Parameters.Add("id_servidor", Id_Servidor)
                    End If

                    ' Added last to match the final ? in the WHERE clause.
                    objComando.Parameters.Add("mx13_id", Id_RegEventos)
                    objComando.ExecuteNonQuery()
                    objTrans.Commit()
                    objComando.Dispose()
                    objComando = Nothing
                    ' The return value on success is the same id that was passed in.
                    IdResultado = Id_RegEventos
                Catch ex As Exception
                    objTrans.Rollback()
                End Try
            End If
            TablaTemp.Dispose()
            TablaTemp = Nothing
            objTrans = Nothing
        Else
            ' Skips an insert when FH1 equals the FH1 of the previous successful insert, tracked
            ' in Flag_FechaInsert, which keeps its value between calls. For example, with
            ' Flag_FechaInsert at its default: FH1 = 08:00 inserts and records 08:00, a second FH1
            ' = 08:00 is skipped and returns 0, and FH1 = 08:05 inserts and records 08:05.
            Dim InsertaGrupo As Boolean = True
            If FH1 IsNot Nothing Then
                ' CDate(Nothing) is the default Date value, which means no FH1 has been recorded
                ' yet.
                If Flag_FechaInsert = CDate(Nothing) Then
                    Flag_FechaInsert = FH1
                    InsertaGrupo = True
                Else
                    If Flag_FechaInsert = CDate(FH1) Then
                        InsertaGrupo = False        ' no insertar
                    Else
                        Flag_FechaInsert = FH1
                        InsertaGrupo = True
                    End If
                End If
            Else
                ' A call without FH1 always inserts and leaves Flag_FechaInsert unchanged.
                InsertaGrupo = True
            End If

            If InsertaGrupo Then
                ' The column list and the 30 ? markers are matched by position to the
                ' Parameters.Add calls below, so they must stay in the same order.
                strSqlIns = "Insert into mx13_reg_evento (mx00_idcliente  ,mx04_idturno         ,mx07_idsucursal  ,mx06_idempresa  ,mx10_asigturno,mx01_id," & _
                                     "  mx13_fh1        ,mx13_fh2             ,mx13_fh3         ,mx13_fh4        ," & _
                                     " mx13_fh1_real   ,mx13_fh2_real        ,mx13_fh3_real    ,mx13_fh4_real   ," & _
                                     " mx13_fh1_turno  ,mx13_fh2_turno       ,mx13_fh3_turno   ,mx13_fh4_turno  ," & _
                                     "  mx13_min_extras ,mx13_min_trabajados  ,mx13_min_atraso  ,mx13_min_ausente," & _
                                     "  mx13_regcerrado ,mx13_usuariocorregido,mx13_regcorregido,mx13_observacion," & _
                                     "  mx05_id,fechaeliminacion,fechaactualizacion,id_servidor" & _
                                     ") Values (?,?,?,?,?,?," & _
                                     " ?,?,?,?," & _
                                     " ?,?,?,?," & _
                                     " ?,?,?,?," & _
                                     " ?,?,?,?," & _
                                     " ?,?,?,?," & _
                                     " ?,?,?,?)"

                Try
                    objTrans = objConeccion.BeginTransaction
                    objComando = New OleDbCommand(strSqlIns, objConeccion, objTrans)

                    ' On insert, a zero id becomes NULL instead of keeping anything, because there
                    ' is no stored row to fall back on.
                    objComando.Parameters.Add("mx00_idcliente", IIf(Id_Cliente = 0, DBNull.Value, Id_Cliente))
                    objComando.Parameters.Add("mx04_idturno", IIf(Id_Turno = 0, DBNull.Value, Id_Turno))
                    objComando.Parameters.Add("mx07_idsucursal", IIf(Id_Sucursal = 0, DBNull.Value, Id_Sucursal))
                    objComando.Parameters.Add("mx06_idempresa", IIf(Id_Empresa = 0, DBNull.Value, Id_Empresa))
                    ' This matches the update rule: with this Presencia, a missing assignment id
                    ' is stored as 0 rather than NULL.
                    If Presencia = tipo_personal.Presencia Then
                        objComando.Parameters.Add("mx10_asigturno", IIf(Id_AsigTurno = 0, 0, Id_AsigTurno))
                    Else
                        objComando.Parameters.Add("mx10_asigturno", IIf(Id_AsigTurno = 0, DBNull.Value, Id_AsigTurno))
                    End If
                    objComando.Parameters.Add("mx01_id", IIf(Id_Persona = 0, DBNull.Value, Id_Persona))
                    If FH1 IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh1", FH1).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh1", DBNull.Value)
                    End If
                    If FH2 IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh2", FH2).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh2", DBNull.Value)
                    End If
                    If FH3 IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh3", FH3).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh3", DBNull.Value)
                    End If
                    If FH4 IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh4", FH4).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh4", DBNull.Value)
                    End If
                    If FH1_Real IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh1_real", FH1_Real).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh1_real", DBNull.Value)
                    End If
                    If FH2_Real IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh2_real", FH2_Real).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh2_real", DBNull.Value)
                    End If
                    If FH3_Real IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh3_real", FH3_Real).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh3_real", DBNull.Value)
                    End If
                    If FH4_Real IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh4_real", FH4_Real).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh4_real", DBNull.Value)
                    End If
                    If FH1_Turno IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh1_turno", FH1_Turno).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh1_turno", DBNull.Value)
                    End If
                    If FH2_Turno IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh2_turno", FH2_Turno).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh2_turno", DBNull.Value)
                    End If
                    If FH3_Turno IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh3_turno", FH3_Turno).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh3_turno", DBNull.Value)
                    End If
                    If FH4_Turno IsNot Nothing Then
                        objComando.Parameters.Add("mx13_fh4_turno", FH4_Turno).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("mx13_fh4_turno", DBNull.Value)
                    End If
                    objComando.Parameters.Add("mx13_min_extras", IIf(Min_Extras = 0, DBNull.Value, Min_Extras))
                    objComando.Parameters.Add("mx13_min_trabajados", IIf(Min_Trabajadas = 0, DBNull.Value, Min_Trabajadas))
                    objComando.Parameters.Add("mx13_min_atraso", IIf(Min_Atraso = 0, DBNull.Value, Min_Atraso))
                    objComando.Parameters.Add("mx13_min_ausente", IIf(Min_Ausentes = 0, DBNull.Value, Min_Ausentes))
                    ' New rows get mx13_regcerrado = 0 when the default is used, and
                    ' traer_ultimoReg counts 0 as an open row.
                    objComando.Parameters.Add("mx13_regcerrado", IIf(Reg_Cerrado = -1, 0, Reg_Cerrado))
                    ' Only an exactly empty string becomes NULL. A string of spaces is stored as
                    ' is, unlike Observacion, which is trimmed first.
                    objComando.Parameters.Add("mx13_usuariocorregido", IIf(Usuario_Corrige = "", DBNull.Value, Usuario_Corrige))
                    objComando.Parameters.Add("mx13_regcorregido", IIf(Reg_Corregido = -1, DBNull.Value, Reg_Corregido))
                    objComando.Parameters.Add("mx13_observacion", IIf(Observacion.Trim = "", DBNull.Value, Observacion))
                    objComando.Parameters.Add("mx05_id", IIf(Id_Punto = 0, DBNull.Value, Id_Punto))
                    If Fecha_Eliminacion IsNot Nothing Then
                        objComando.Parameters.Add("fechaeliminacion", Fecha_Eliminacion)
                    Else
                        objComando.Parameters.Add("fechaeliminacion", DBNull.Value)
                    End If
                    'fechaactualizacion
                    If FechaHoraServer Then
                        ' Inserts store Fecha_Server without the extra minute that updates add.
                        objComando.Parameters.Add("fechaactualizacion", Fecha_Server).OleDbType = OleDbType.Date
                    Else
                        objComando.Parameters.Add("fechaactualizacion", Fecha_Server).OleDbType = OleDbType.Date
                    End If
                    objComando.Parameters.Add("id_servidor", IIf(Id_Servidor = 0, DBNull.Value, Id_Servidor))
                    objComando.ExecuteNonQuery()
                    objTrans.Commit()
                    ' The new id is read after Commit through Identity, using the same connection
                    ' and transaction object. It is converted with CLng, so the returned value is
                    ' a whole number.
                    IdResultado = CLng(Identity(objConeccion, objTrans))
                Catch ex As Exception
                    objTrans.Rollback()
                    ' On failure the duplicate marker is cleared. A retry with the same FH1 is
                    ' therefore not mistaken for an already-inserted row.
                    If FH1 IsNot Nothing Then Flag_FechaInsert = CDate(Nothing)
                End Try
                ' Runs after the Try on both success and failure, so the command is disposed on
                ' both paths of the insert.
                objComando.Dispose()
                objComando = Nothing
            End If
        End If
        Return IdResultado
    End Function

    ''' <summary>
    ''' Returns at most one row. It is the person's row with the highest mx13_id that is not closed
    ''' (mx13_regcerrado is 0 or NULL), has no mx13_fh4 and has no fechaeliminacion. If no row
    ''' qualifies, the table is empty.
    ''' </summary>
    Function traer_ultimoReg(ByVal Id_Persona As Long) As DataTable
        Dim objAdaptador As OleDb.OleDbDataAdapter
        Dim strSql As String = " Select top 1 * from mx13_reg_evento " & _
                                             "            Where mx01_id = ?       and " & _
                                                    "                    ((mx13_regcerrado=0 Or mx13_regcerrado is null)   And  MX13_FH4 IS NULL) and " & _
                                                    " fechaeliminacion is null " & _
                                                    " Order by mx13_id desc "

        Dim TablaTemp As New DataTable
        objAdaptador = New OleDb.OleDbDataAdapter(strSql, objConeccion)
        ' This is the only parameter, and it fills the single ? for mx01_id.
        objAdaptador.SelectCommand.Parameters.Add("@mx01_id", Id_Persona)
        objAdaptador.MissingSchemaAction = MissingSchemaAction.AddWithKey
        objAdaptador.Fill(TablaTemp)
        objAdaptador.Dispose()
        objAdaptador = Nothing
        Return TablaTemp
    End Function

    ''' <summary>
    ''' Deletes every row whose fechaactualizacion is earlier than midnight at the start of the day
    ''' DiasRegEvento days before Fecha. For example, with Fecha at 14:30 on day D and DiasRegEvento
    ''' = 30, the cutoff is 00:00 of day D-30.
    ''' </summary>
    Sub Elimina_RegEventos_Antiguos(ByVal Fecha As Date)
        Dim objAdaptador As OleDb.OleDbDataAdapter
        Dim tabla As New DataTable
        ' Multiplying by -1 makes DateAdd count backwards. A negative DiasRegEvento would move the
        ' cutoff into the future.
        Dim paramDesde As DateTime = DateAdd(DateInterval.Day, DiasRegEvento * -1, Fecha)
        Dim strSql As String = ""
        strSql = "  DELETE                                     "
        strSql = strSql & " FROM     MX13_REG_EVENTO              "
        ' The comparison is strict, so rows stamped exactly at the cutoff midnight are kept.
        strSql = strSql & " WHERE    FECHAACTUALIZACION < ?                    "
        objAdaptador = New OleDb.OleDbDataAdapter(strSql, objConeccion)
        ' .Date drops the time of day, so the cutoff does not depend on the hour of Fecha.
        objAdaptador.SelectCommand.Parameters.Add("@MX10_FECHA", paramDesde.Date)
        objAdaptador.MissingSchemaAction = MissingSchemaAction.AddWithKey
        ' The DELETE runs when Fill executes the select command. It returns no rows, so tabla
        ' stays empty, and the number of deleted rows is not reported.
        objAdaptador.Fill(tabla)
        ' The select command is disposed explicitly before the adapter itself.
        objAdaptador.SelectCommand.Dispose()
        objAdaptador.Dispose()
        objAdaptador = Nothing
    End Sub


End Class
