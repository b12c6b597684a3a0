' Provides read and save routines for two tables over a connection supplied by the caller, with
' one class per table and each class pairing a select method with a save method. The save method
' updates when given a nonzero record id and inserts otherwise. On the update path it first calls
' the class's select method for that id, and for every argument left at zero or blank it writes
' back the value already stored. Each write runs in its own transaction on the shared connection,
' which must already be open. Each save returns the record id, or 0 when the write fails and is
' rolled back.
Imports System.Data.OleDb

''' <summary>
''' Holds no connection of its own: every query runs on the connection handed to the constructor, so
''' opening and closing it stays with the caller.
''' </summary>
Public Class MxCl_EvntNoAsign
    Dim objConeccion As System.Data.OleDb.OleDbConnection
    ''' <summary>
    ''' Captured once when the instance is created, so every later save stamps the same moment
    ''' unless the caller assigns a new value first.
    ''' </summary>
    Public Fecha_Server As DateTime = Date.Now
    ''' <summary>
    ''' On update, chooses whether fechaactualizacion goes to the provider as a DateTime (True) or
    ''' as text formatted dd/MM/yyyy HH:mm:ss (False).
    ''' </summary>
    Public FechaHoraServer As Boolean = True

    Public Sub New(ByRef coneccionSQL As System.Data.OleDb.OleDbConnection)
        objConeccion = coneccionSQL
    End Sub
    ''' <summary>
    ''' Each argument left at 0 drops its filter, so calling with no arguments returns the whole
    ''' table; nonzero arguments are combined with AND.
    ''' </summary>
    Public Function traer_Registros(Optional ByVal Id_Evento As Long = 0, Optional ByVal Id_Persona As Long = 0 _
                                  , Optional ByVal Id_Sucursal As Long = 0, Optional ByVal Id_Cliente As Long = 0 _
                                  , Optional ByVal Id_Punto As Long = 0) As DataTable
        Dim sSQL As String = " Select * From MX21_EVNT_NOASIGN "

        ' The always-true mx21_id=mx21_id keeps a WHERE clause in place so that every later filter
        ' can be appended the same way, with a leading and.
        If Id_Evento = 0 Then
            sSQL += " Where mx21_id=mx21_id "
        Else
            sSQL += " Where mx21_id=? "
        End If

        ' Example: traer_Registros(0, 5, 0, 3) yields Where mx21_id=mx21_id and mx01_id=? and
        ' mx00_idcliente=?, bound to 5 and then 3.
        If Id_Persona <> 0 Then
            sSQL += " and mx01_id=? "
        End If
        If Id_Sucursal <> 0 Then
            sSQL += " and mx07_idsucursal=? "
        End If
        If Id_Cliente <> 0 Then
            sSQL += " and mx00_idcliente=? "
        End If
        If Id_Punto <> 0 Then
            sSQL += " and mx05_id=? "
        End If

        Dim Tabla As New DataTable
        Dim daDatos = New OleDbDataAdapter(sSQL, objConeccion)
        With daDatos
            ' Loads primary key information into the returned table along with the rows.
            .MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' OleDb binds ? placeholders by position, not by name, so these Adds must stay in the
            ' same order and under the same conditions as the clauses built above.
            If Id_Evento <> 0 Then
                .SelectCommand.Parameters.Add("mx21_id", Id_Evento)
            End If
            If Id_Persona <> 0 Then
                .SelectCommand.Parameters.Add("mx01_id", Id_Persona)
            End If
            If Id_Sucursal <> 0 Then
                .SelectCommand.Parameters.Add("mx07_idsucursal", Id_Sucursal)
            End If
            If Id_Cliente <> 0 Then
                .SelectCommand.Parameters.Add("mx00_idcliente", Id_Cliente)
            End If
            If Id_Punto <> 0 Then
                .SelectCommand.Parameters.Add("mx05_id", Id_Punto)
            End If

            .Fill(Tabla)
        End With
        daDatos.Dispose()
        daDatos = Nothing

        Return Tabla
    End Function

    ''' <summary>
    ''' Returns Id_Evento on a successful update, the value from Mx_Def_Generales.Identity after an
    ''' insert, and 0 when Id_Evento has no stored row or the write throws and is rolled back.
    ''' </summary>
    Public Function agregar_Registro(Optional ByVal Id_Evento As Long = 0, Optional ByVal Id_Persona As Long = 0 _
                            , Optional ByVal Id_Empresa As Long = 0, Optional ByVal Id_Sucursal As Long = 0 _
                            , Optional ByVal Id_Cliente As Long = 0, Optional ByVal Fecha_Marcado As String = "" _
                            , Optional ByVal Id_Punto As Long = 0, Optional ByVal Fecha_Eliminacion As String = "" _
                            , Optional ByVal Id_Servidor As Long = 0) As Long
        Dim Id_insertado As Long = 0

        Dim comando As OleDbCommand
        Dim Tabla As DataTable
        Dim transaccion As OleDbTransaction
        Dim sSQL As String
        If Id_Evento <> 0 Then  'quiere decir que es update edicion
            Tabla = New DataTable
            ' The stored row is read before BeginTransaction because the select adapter has no
            ' transaction attached, and OleDb refuses to run such a command while the connection
            ' has a pending local transaction.
            Tabla = traer_Registros(Id_Evento)
            ' An id with no stored row falls through with nothing written and the method returns
            ' 0; it is not turned into an insert.
            If Tabla.Rows.Count > 0 Then
                Try
                    sSQL = " Update MX21_EVNT_NOASIGN "
                    sSQL += " Set mx01_id=? "
                    sSQL += ", mx07_idsucursal=? " '//// Agregado para Stand Alone
                    sSQL += ",  mx00_idcliente=?"
                    sSQL += ",  mx21_fhmarcado=?"
                    sSQL += ",  mx05_id=?"
                    sSQL += ",  fechaeliminacion=?"
                    sSQL += ",  fechaactualizacion=?"
                    sSQL += ",  id_servidor=? "
                    ' Nine placeholders: the parameters below must be added in exactly this column
                    ' order, ending with the key.
                    sSQL += " Where mx21_id=? "

                    transaccion = objConeccion.BeginTransaction()
                    comando = New OleDbCommand(sSQL, objConeccion, transaccion)
                    With comando
                        ' A zero argument means keep the stored value, so this update can never
                        ' set these ids to 0 or clear them to NULL.
                        .Parameters.Add("mx01_id", IIf(Id_Persona = 0, Tabla.Rows(0)("mx01_id"), Id_Persona))
                        .Parameters.Add("mx07_idsucursal", IIf(Id_Sucursal = 0, Tabla.Rows(0)("mx07_idsucursal"), Id_Sucursal))
                        .Parameters.Add("mx00_idcliente", IIf(Id_Cliente = 0, Tabla.Rows(0)("mx00_idcliente"), Id_Cliente))

                        '//// Modificado Stand Alone
                        Fecha_Marcado = IIf(Fecha_Marcado.Trim = "", IIf(IsDBNull(Tabla.Rows(0)("mx21_fhmarcado")), "", Tabla.Rows(0)("mx21_fhmarcado")), Fecha_Marcado)
                        ' The assignment above swaps a blank date for the stored one, turned into
                        ' text and parsed back by CDate under the current culture; a blank
                        ' argument with a NULL stored value ends up here and writes NULL.
                        If Fecha_Marcado.Trim = "" Then
                            .Parameters.Add("mx21_fhmarcado", DBNull.Value)
                        Else
                            .Parameters.Add("mx21_fhmarcado", CDate(Fecha_Marcado))
                        End If

                        .Parameters.Add("mx05_id", IIf(Id_Punto = 0, Tabla.Rows(0)("mx05_id"), Id_Punto))

                        ' Same rule as the marked date: a blank argument keeps the stored deletion
                        ' date, and a stored NULL stays NULL.
                        Fecha_Eliminacion = IIf(Fecha_Eliminacion.Trim = "", IIf(IsDBNull(Tabla.Rows(0)("fechaeliminacion")), "", Tabla.Rows(0)("fechaeliminacion")), Fecha_Eliminacion)
                        If Fecha_Eliminacion.Trim = "" Then
                            .Parameters.Add("fechaeliminacion", DBNull.Value)
                        Else
                            .Parameters.Add("fechaeliminacion", CDate(Fecha_Eliminacion))
                        End If

                        ' Fecha_Server is bound as a DateTime when FechaHoraServer is True;
                        ' otherwise it is sent as formatted text and its conversion is left to the
                        ' provider and database.
                        If FechaHoraServer = True Then
                            .Parameters.Add("fechaactualizacion", Fecha_Server)
                        Else
                            .Parameters.Add("fechaactualizacion", Format(Fecha_Server, "dd/MM/yyyy HH:mm:ss"))
                        End If
                        .Parameters.Add("id_servidor", IIf(Id_Servidor = 0, Tabla.Rows(0)("id_servidor"), Id_Servidor))
                        ' The key goes last to match the trailing Where mx21_id=?.
                        .Parameters.Add("mx21_id", Id_Evento)
                        .ExecuteNonQuery()
                    End With

                    transaccion.Commit()

                    ' Set only after Commit succeeds, so any exception above leaves the return
                    ' value at 0.
                    Id_insertado = Id_Evento
                Catch ex As Exception
                    ' Undoes the update; the exception is not rethrown, so the caller sees only
                    ' the 0 return.
                    transaccion.Rollback()
                End Try
            End If
        Else

            Try
                ' The insert names seven columns and fechaeliminacion is not among them, so
                ' Fecha_Eliminacion has no effect on this path.
                sSQL = "Insert into MX21_EVNT_NOASIGN " &
                    "(mx01_id,mx07_idsucursal, mx00_idcliente,mx21_fhmarcado,mx05_id,fechaactualizacion,Id_Servidor)" &
                    "  values " &
                    " (?,?,?,?,?,?,?) "

                transaccion = objConeccion.BeginTransaction()
                comando = New OleDbCommand(sSQL, objConeccion, transaccion)
                With comando
                    ' On insert, zero means no value: each zero id is stored as NULL rather than
                    ' 0.
                    .Parameters.Add("@mx01_id", IIf(Id_Persona = 0, DBNull.Value, Id_Persona))
                    .Parameters.Add("@mx07_idsucursal", IIf(Id_Sucursal = 0, DBNull.Value, Id_Sucursal))
                    .Parameters.Add("@mx00_idcliente", IIf(Id_Cliente = 0, DBNull.Value, Id_Cliente))

                    '//// Modificado Stand Alone
                    If Fecha_Marcado.Trim = "" Then
                        .Parameters.Add("@mx21_fhmarcado", DBNull.Value)
                    Else
                        .Parameters.Add("@mx21_fhmarcado", CDate(Fecha_Marcado))
                    End If

                    .Parameters.Add("@mx05_id", IIf(Id_Punto = 0, DBNull.Value, Id_Punto))
                    ' Unlike the update path, the insert always sends the formatted text, whatever
                    ' FechaHoraServer holds.
                    .Parameters.Add("@fechaactualizacion", Format(Fecha_Server, "dd/MM/yyyy HH:mm:ss"))
                    .Parameters.Add("@id_servidor", IIf(Id_Servidor = 0, DBNull.Value, Id_Servidor))
                    .ExecuteNonQuery()
                End With

                transaccion.Commit()
                ' Identity is given the connection and the committed transaction, and its result
                ' becomes the return value.
                Id_insertado = Mx_Def_Generales.Identity(objConeccion, transaccion)
            Catch ex As Exception
                transaccion.Rollback()
            End Try
            transaccion = Nothing
        End If
        Return Id_insertado
    End Function
End Class

''' <summary>
''' Follows the same pattern as MxCl_EvntNoAsign for mx12_evnt_fallido, but receives dates as
''' objects and binds them typed as OleDbType.Date instead of running strings through CDate.
''' </summary>
Public Class MxCl_EvnFallido
    Dim objConeccion As System.Data.OleDb.OleDbConnection
    Public Fecha_Server As DateTime = Date.Now
    ''' <summary>
    ''' Both FechaHoraServer branches in agregar_RegFallidos bind the same typed date, so this flag
    ''' does not change what that method sends.
    ''' </summary>
    Public FechaHoraServer As Boolean = True

    Public Sub New(ByRef coneccionSQL As System.Data.OleDb.OleDbConnection)
        objConeccion = coneccionSQL
    End Sub

    ''' <summary>
    ''' An id of 0 or less returns every row; a positive id adds the key filter.
    ''' </summary>
    Public Function traer_RegFallidos(Optional ByVal Id_EvntFallido As Long = 0) As DataTable
        Dim sSQL As String
        Dim Tabla As DataTable
        sSQL = "Select * From mx12_evnt_fallido "
        If Id_EvntFallido > 0 Then
            sSQL += " Where mx12_id=? "
        End If

        Dim cmd As OleDbDataAdapter = New OleDbDataAdapter(sSQL, objConeccion)
        With cmd
            Tabla = New DataTable
            ' Key schema is loaded only for the single-row lookup used by the update path; the
            ' full listing is filled without it.
            If Id_EvntFallido > 0 Then
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand.Parameters.Add("@mx12_id", Id_EvntFallido)
            End If

            .Fill(Tabla)
        End With
        cmd.Dispose()
        cmd = Nothing
        Return Tabla
    End Function

    ''' <summary>
    ''' Returns Id_EvntFallido after a successful update, the Identity value after an insert, and 0
    ''' if anything throws; Fecha_Intento and Fecha_Eliminacion are bound as dates whenever they are
    ''' not Nothing.
    ''' </summary>
    Public Function agregar_RegFallidos(Optional ByVal Id_EvntFallido As Long = 0 _
                                        , Optional ByVal Id_Cliente As Long = 0, Optional ByVal Id_Punto As Long = 0 _
                                        , Optional ByVal Id_Sucursal As Long = 0, Optional ByVal Id_AsigTurno As Long = 0 _
                                        , Optional ByVal Fecha_Intento As Object = Nothing _
                                        , Optional ByVal Fecha_Eliminacion As Object = Nothing, Optional ByVal Id_Servidor As Long = 0) As Long
        Dim Id_Retorno As Long
        Dim cmd As OleDbCommand
        Dim cmda As OleDbDataAdapter
        Dim Tabla As DataTable
        Dim transaccion As OleDbTransaction
        Dim sSQL As String = ""

        If Id_EvntFallido > 0 Then  'quiere decir que es update 
            Tabla = New DataTable
            ' Read before BeginTransaction, for the same reason as in MxCl_EvntNoAsign.
            Tabla = traer_RegFallidos(Id_EvntFallido)
            sSQL = "Update mx12_evnt_fallido" _
                    & " Set mx00_idcliente=?" _
                    & ",  mx05_id=?" _
                    & ", mx07_idsucursal=?" _
                    & ",  mx10_asigturno=?" _
                    & ",  fechaintento=?" _
                    & ",  fechaeliminacion=?" _
                    & ",  fechaactualizacion=?" _
                    & ",  id_servidor=? " _
                    & " Where mx12_id=? "
            ' A missing row makes Tabla.Rows(0) throw inside this Try, so an unknown id is rolled
            ' back and returns 0 instead of being inserted.
            Try
                transaccion = objConeccion.BeginTransaction
                cmd = New OleDbCommand(sSQL, objConeccion, transaccion)
                With cmd
                    ' Zero keeps the stored value, carrying a stored NULL through as DBNull.
                    If Id_Cliente = 0 Then
                        .Parameters.Add("mx00_idcliente", IIf(IsDBNull(Tabla.Rows(0)("mx00_idcliente")), DBNull.Value, Tabla.Rows(0)("mx00_idcliente")))
                    Else
                        .Parameters.Add("mx00_idcliente", Id_Cliente)
                    End If
                    If Id_Punto = 0 Then
                        .Parameters.Add("mx05_id", IIf(IsDBNull(Tabla.Rows(0)("mx05_id")), DBNull.Value, Tabla.Rows(0)("mx05_id")))
                    Else
                        .Parameters.Add("mx05_id", Id_Punto)
                    End If
                    If Id_Sucursal = 0 Then
                        .Parameters.Add("mx07_idsucursal", IIf(IsDBNull(Tabla.Rows(0)("mx07_idsucursal")), DBNull.Value, Tabla.Rows(0)("mx07_idsucursal")))
                    Else
                        .Parameters.Add("mx07_idsucursal", Id_Sucursal)
                    End If
                    If Id_AsigTurno = 0 Then
                        .Parameters.Add("mx10_asigturno", IIf(IsDBNull(Tabla.Rows(0)("mx10_asigturno")), DBNull.Value, Tabla.Rows(0)("mx10_asigturno")))
                    Else
                        .Parameters.Add("mx10_asigturno", Id_AsigTurno)
                    End If

                    ' Nothing keeps the stored attempt date, or stays Nothing when the stored
                    ' value is NULL, which the next test turns into DBNull.
                    Fecha_Intento = IIf(Fecha_Intento Is Nothing, IIf(IsDBNull(Tabla.Rows(0)("fechaintento")), Nothing, Tabla.Rows(0)("fechaintento")), Fecha_Intento)
                    If Fecha_Intento Is Nothing Then
                        .Parameters.Add("fechaintento", DBNull.Value)
                    Else
                        .Parameters.Add("fechaintento", Fecha_Intento).OleDbType = OleDbType.Date
                    End If

                    ' A blank Fecha_Eliminacion keeps the stored deletion date, or Nothing
                    ' if none is stored.
                    Fecha_Eliminacion = IIf(Fecha_Eliminacion Is Nothing OrElse Fecha_Eliminacion.ToString.Trim = "", IIf(IsDBNull(Tabla.Rows(0)("fechaeliminacion")), Nothing, Tabla.Rows(0)("fechaeliminacion")), Fecha_Eliminacion)
                    If Fecha_Eliminacion Is Nothing Then
                        .Parameters.Add("@fechaeliminacion", DBNull.Value)
                    Else
                        .Parameters.Add("@fechaeliminacion", Fecha_Eliminacion).OleDbType = OleDbType.Date
                    End If

                    '//// Modificado Stand Alone
                    If FechaHoraServer = True Then
                        .Parameters.Add("fechaactualizacion", Fecha_Server).OleDbType = OleDbType.Date
                    Else
                        .Parameters.Add("fechaactualizacion", Fecha_Server).OleDbType = OleDbType.Date
                    End If
                    If Id_Servidor = 0 Then
                        .Parameters.Add("@id_servidor", IIf(IsDBNull(Tabla.Rows(0)("id_servidor")), DBNull.Value, Tabla.Rows(0)("id_servidor")))
                    Else
                        .Parameters.Add("@id_servidor", Id_Servidor)
                    End If
                    ' The key goes last to match the trailing Where mx12_id=?.
                    .Parameters.Add("mx12_id", Id_EvntFallido)
                    .ExecuteNonQuery()
                End With

                transaccion.Commit()
                Tabla.Dispose()
                Tabla = Nothing

                Id_Retorno = Id_EvntFallido
            Catch ex As Exception
                transaccion.Rollback()
            End Try
        Else
            ' Eight placeholders in column order; the Adds below must follow it exactly.
            sSQL = "Insert into mx12_evnt_fallido " _
                    & "(mx00_idcliente,mx05_id,mx07_idsucursal   ,mx10_asigturno," _
                    & "  fechaintento  ,fechaeliminacion,fechaactualizacion,id_servidor   )" _
                    & " values " _
                    & "(?,?,?,?,  ?,?,?,?) "
            Try

                transaccion = objConeccion.BeginTransaction
                cmd = New OleDbCommand(sSQL, objConeccion, transaccion)
                With cmd
                    ' Zero ids are stored as NULL.
                    .Parameters.Add("@mx00_idcliente", IIf(Id_Cliente = 0, DBNull.Value, Id_Cliente))
                    .Parameters.Add("@mx05_id", IIf(Id_Punto = 0, DBNull.Value, Id_Punto))
                    .Parameters.Add("@mx07_idsucursal", IIf(Id_Sucursal = 0, DBNull.Value, Id_Sucursal))
                    .Parameters.Add("@mx10_asigturno", IIf(Id_AsigTurno = 0, DBNull.Value, Id_AsigTurno))
                    If Fecha_Intento Is Nothing Then
                        .Parameters.Add("@fechaintento", DBNull.Value)
                    Else
                        .Parameters.Add("@fechaintento", Fecha_Intento).OleDbType = OleDbType.Date
                    End If
                    ' Unlike the update path, only Nothing counts as missing here, and no stored
                    ' value is consulted on insert.
                    If Fecha_Eliminacion Is Nothing Then
                        .Parameters.Add("@Fecha_Eliminacion", DBNull.Value)
                    Else
                        .Parameters.Add("@Fecha_Eliminacion", Fecha_Eliminacion).OleDbType = OleDbType.Date
                    End If
                    '//// Modificado Stand Alone
                    If FechaHoraServer = True Then
                        .Parameters.Add("fechaactualizacion", Fecha_Server).OleDbType = OleDbType.Date
                    Else
                        .Parameters.Add("fechaactualizacion", Fecha_Server).OleDbType = OleDbType.Date
                    End If
                    .Parameters.Add("@Id_Servidor", IIf(Id_Servidor = 0, DBNull.Value, Id_Servidor))
                    .ExecuteNonQuery()
                End With

                transaccion.Commit()
                ' Stays at 0 if the insert or commit throws, since the catch only rolls back.
                Id_Retorno = Mx_Def_Generales.Identity(objConeccion, transaccion)
                cmd.Dispose()
                cmd = Nothing
            Catch ex As Exception
                transaccion.Rollback()
            End Try
        End If
        ' Id_Retorno starts at 0, which is what callers get after any failure.
        Return Id_Retorno
    End Function

End Class
