' Wraps one OleDb connection and runs all of this class's SQL through it: lookups in
' configuracion_sistema and Validacion by point code or serial, an insert into the event log,
' updates of a point's sync state and equipment data, and table copies from a source database into
' a destination table. The connection arrives through the constructor and is shared by every
' method. Reads go through OleDbDataAdapter.Fill. Every write except Guardar_Tablas_Precarga opens
' the connection first if it is closed and leaves it open. The copy methods build their SQL from
' the table and column names passed in, empty the destination with DELETE, fill it with INSERT ...
' SELECT, and use the affected-row counts to decide whether to retry and which Boolean to return.
Option Strict On

Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.Data

''' <summary>
''' The three suppressed rules are globalization analysis warnings about cultures, format providers
''' and literal strings. Suppressing them changes no behavior; for example, CStr still uses the
''' current culture when the log time is turned into text.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1304:RuleSpecifyCultureInfo")> _
 <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1303:RuleDoNotPassLiteralsAsLocalizedParameters")> _
 <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Globalization", "CA1305:RuleSpecifyIFormatProvider")> _
 Public Class MxCL_Data

#Region " Variables Privadas "
    ''' <summary>
    ''' Every command and adapter below uses this connection. Only the one-argument constructor
    ''' assigns it, and no member closes or disposes it, so the caller keeps ownership and decides
    ''' when the connection ends.
    ''' </summary>
    Private Coneccion As OleDbConnection
#End Region

#Region " Constructor Clase "
    '****************************************************************************
    '*NOMBRE: MxCL_Data()
    '*DESCRIPCION: Constructor de la clase
    '*RETORNO: Null
    '*PARAMETROS:
    '*      Entrada:  Null
    '*      Salida:  Null
    '*MODIFICACIONES:
    '****************************************************************************
    Public Sub New(ByVal cn As OleDbConnection)
        ' Stores the reference as given. The connection may arrive open or closed, because reads
        ' open it through Fill and writes open it when needed.
        Me.Coneccion = cn
    End Sub

    ''' <summary>
    ''' Leaves Coneccion as Nothing. The field is private and is set nowhere else, so an instance
    ''' made here has no connection for any of the queries below.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region " Funciones para Accedan a las BD "
    '****************************************************************************
    '*NOMBRE: CabeceraSistema(ByVal CodPunto As String) As DataTable
    '*DESCRIPCION: Obtener la cabecera del sistema
    '*RETORNO: DataTable
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function CabeceraSistema(ByVal CodPunto As String) As DataTable
        Dim qry As String
        ' Returns every column of the rows whose Id_Punto equals the code. An unknown code gives a
        ' table with the columns but no rows, so callers must check Rows.Count before reading row
        ' 0.
        qry = "SELECT * From configuracion_sistema where Id_Punto = ?"

        Dim da As New OleDbDataAdapter(qry, Coneccion)
        ' OleDb binds parameters by position to the ? marks, so the "@Id_Punto" name is only a
        ' label. A Nothing code is sent as an empty string, which matches only rows whose Id_Punto
        ' is stored empty.
        da.SelectCommand.Parameters.AddWithValue("@Id_Punto", If(CodPunto, String.Empty))
        Dim dt As New DataTable

        ' Fill opens a closed connection for the query and restores its closed state afterwards.
        ' That is why the read methods need no explicit Open, unlike the writes.
        da.Fill(dt)

        Return dt
    End Function

    '****************************************************************************
    '*NOMBRE: ActualizaRegistrosLOG
    '*DESCRIPCION:Actualizacion del Log de Eventos
    '*RETORNO: DataTable
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Sub ActualizaRegistrosLOG(ByVal CodPunto As String, ByVal IPPunto As String, ByVal OSPunto As String, _
                                    ByVal EventoDescripcion As String, ByVal UserName As String, _
                                    ByVal FechaCliente As String, ByVal HoraCliente As String, ByVal TiempoCliente As DateTime)

        Dim qry As String

        ' The nine ? marks are bound in the order of the column list, so the nine AddWithValue
        ' calls below must keep exactly that order. Adding a column means adding a mark and a
        ' parameter at the matching position.
        qry = "INSERT INTO Bitacora_proceso(Id_punto, IP_Punto, OS_Punto, UserID, UserName, Evento, FechaCliente,HoraCliente,TiempoCliente)" _
            & " VALUES(?,?,?,?,?,?,?,?,?)"

        Dim cmd As New OleDbCommand(qry, Coneccion)
        cmd.Parameters.AddWithValue("@Id_punto", If(CodPunto, String.Empty))
        cmd.Parameters.AddWithValue("@IP_Punto", If(IPPunto, String.Empty))
        cmd.Parameters.AddWithValue("@OS_Punto", If(OSPunto, String.Empty))
        ' UserName supplies both UserID and UserName, so in every row written here the two columns
        ' hold the same text.
        cmd.Parameters.AddWithValue("@UserID", If(UserName, String.Empty))
        cmd.Parameters.AddWithValue("@UserName", If(UserName, String.Empty))
        cmd.Parameters.AddWithValue("@Evento", If(EventoDescripcion, String.Empty))
        cmd.Parameters.AddWithValue("@FechaCliente", If(FechaCliente, String.Empty))
        cmd.Parameters.AddWithValue("@HoraCliente", If(HoraCliente, String.Empty))
        ' CStr turns TiempoCliente into text using the current culture's date format. The stored
        ' value therefore depends on the client's regional settings and is not a typed date.
        cmd.Parameters.AddWithValue("@TiempoCliente", CStr(TiempoCliente))
        Dim resp As Integer

        ' ExecuteNonQuery needs an open connection. It is opened only when Closed and is left open
        ' after the insert for later calls.
        If Coneccion.State = ConnectionState.Closed Then Coneccion.Open()

        ' Errors from the insert, such as a missing table or column, reach the caller. Otherwise
        ' the sub reports nothing back.
        resp = cmd.ExecuteNonQuery

    End Sub

    '****************************************************************************
    '*NOMBRE: EstadoSincronizacion
    '*DESCRIPCION: Obtener el estado de la sincronizacion
    '*RETORNO: DataTable
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function EstadoSincronizacion(ByVal CodPunto As String) As DataTable
        Dim qry As String
        ' Reads only the EstadoSincro column. Zero rows means the point code is not configured,
        ' and each duplicate Id_Punto row would appear separately.
        qry = "SELECT EstadoSincro From configuracion_sistema where Id_Punto = ?"

        Dim da As New OleDbDataAdapter(qry, Coneccion)
        da.SelectCommand.Parameters.AddWithValue("@Id_Punto", If(CodPunto, String.Empty))
        Dim dt As New DataTable

        da.Fill(dt)

        Return dt
    End Function
    Public Function COD_Punto(ByVal Serie As String) As DataTable
        Dim qry As String
        ' Works in the reverse direction of the other lookups: it finds the Id_Punto whose
        ' SerieDLL matches the serial. The result may have zero rows, or several if more than one
        ' row has the same serial.
        qry = "SELECT Id_Punto From configuracion_sistema where SerieDLL = ?"

        Dim da As New OleDbDataAdapter(qry, Coneccion)
        da.SelectCommand.Parameters.AddWithValue("@SerieDLL", If(Serie, String.Empty))
        Dim dt As New DataTable

        da.Fill(dt)

        Return dt
    End Function
    '****************************************************************************
    '*NOMBRE: CodigoUsuarioSerie(ByVal Serie As String) As DataTable
    '*DESCRIPCION: Obtener el codigo de usuario a partir del numero de serie 
    '*RETORNO: DataTable
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function CodigoUsuarioSerie(ByVal Serie As String) As DataTable
        Dim qry As String
        ' Reads IdCodigoUsuario from Validacion for the rows whose Serie matches. As with the
        ' other lookups, no match gives an empty table, not an error.
        qry = "SELECT  IdCodigoUsuario From Validacion where Serie = ?"

        Dim da As New OleDbDataAdapter(qry, Coneccion)
        da.SelectCommand.Parameters.AddWithValue("@Serie", If(Serie, String.Empty))
        Dim dt As New DataTable

        da.Fill(dt)

        Return dt
    End Function


    '****************************************************************************
    '*NOMBRE: ActualizarEstadoSincroBD(ByVal CodPunto As String, ByVal EstadoSincro As String)
    '*DESCRIPCION: Actualizar el estado de la sincronizacion
    '*RETORNO: Null
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Sub ActualizarEstadoSincroBD(ByVal CodPunto As String, ByVal EstadoSincro As String)
        Dim qry As String

        ' The marks are bound in order, so EstadoSincro must be added before Id_Punto. Swapping
        ' the two AddWithValue calls would write the point code into EstadoSincro and match rows
        ' on the state text.
        qry = "UPDATE configuracion_sistema" _
            & " SET EstadoSincro = ? " _
            & " WHERE Id_Punto = ? "

        Dim cmd As New OleDbCommand(qry, Coneccion)
        cmd.Parameters.AddWithValue("@EstadoSincro", If(EstadoSincro, String.Empty))
        cmd.Parameters.AddWithValue("@Id_Punto", If(CodPunto, String.Empty))
        Dim resp As Integer

        If Coneccion.State = ConnectionState.Closed Then Coneccion.Open()

        ' Updates every row with this Id_Punto. An unknown code changes no rows and raises no
        ' error, so the caller cannot tell it apart from a successful update.
        resp = cmd.ExecuteNonQuery

    End Sub


    '****************************************************************************
    '*NOMBRE: TablasRoot() As DataTable
    '*DESCRIPCION: Obtener el listado de las tablas
    '*RETORNO: DataTable
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function TablasRoot() As DataTable
        Dim qry As String

        ' The adapter has no parameters and returns the whole Tablas_Sincro table, ordered by
        ' Orden ascending. Rows with equal Orden values come back in no fixed order.
        qry = "SELECT *   FROM Tablas_Sincro order by Orden asc"

        Dim da As New OleDbDataAdapter(qry, Coneccion)
        Dim dt As New DataTable

        da.Fill(dt)

        Return dt
    End Function

    '****************************************************************************
    '*NOMBRE: Guardar_Tabla_Validacion
    '*DESCRIPCION: Copiar la ultima validacion a la tabla destino
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function Guardar_Tabla_Validacion(ByVal CampoClave As String, ByVal ValorClave As String, ByVal BDOrigen As String, ByVal BDDestino As String, ByVal TablaOrigen As String, ByVal TablaDestino As String, ByVal CampoOrden As String) As Boolean

        ' Table and column names cannot be OleDb parameters, so they are joined into the text and
        ' only ValorClave is bound. The subquery takes the maximum CampoOrden over the whole
        ' source table, not only over rows with this key, so a row is copied only when the newest
        ' row of the table has the key. Example: rows (key A, order 1) and (key B, order 2) with
        ' ValorClave A give a maximum of 2, no match, zero rows copied and False. Because the
        ' INSERT has no column list, both tables need the same columns in the same order.
        Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT Top 1  * FROM [" & TablaOrigen & "] WHERE " & CampoClave & "=? and " & CampoOrden & " in (Select max (" & CampoOrden & ") from [" & TablaOrigen & "]) Order by " & CampoOrden & " Desc"
        Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)
        ' Binds ValorClave to the single ? in the WHERE clause. A Nothing key becomes an empty
        ' string.
        CMD_Guardar.Parameters.AddWithValue("@ValorClave", If(ValorClave, String.Empty))

        Dim resp As Integer

        ' The connection is opened before the Try, so a failure to open reaches the caller.
        ' Failures of the statements below are handled by the Catch.
        If Coneccion.State = ConnectionState.Closed Then Coneccion.Open()

        ' Any exception from the copy or the updates is caught and ignored. The function then ends
        ' with the default Boolean value, False.
        Try

            ' **************************************************************
            ' *** Ejecutando la consulta que crea la copia la validación
            ' **************************************************************
            resp = CMD_Guardar.ExecuteNonQuery
            ' A positive count means the latest row was inserted into the destination. Zero means
            ' nothing matched.
            If resp > 0 Then

                ' **************************************************************
                ' *** Ejecutando  la consulta para actualizar la Salida
                ' **************************************************************
                Dim sql2 As String = "Update [" & TablaDestino & "]  set  Salida=False Where " & CampoOrden & " in (Select max (" & CampoOrden & ") from [" & TablaDestino & "] where Salida is null)"
                ' Sets Salida to False on the destination row with the highest CampoOrden
                ' among rows whose Salida is null. When that changes nothing, the
                ' next statement targets the highest row with Salida='True'.
                Dim cmd2 As New OleDbCommand(sql2, Coneccion)

                Dim resp2 As Integer

                resp2 = cmd2.ExecuteNonQuery

                ' Returns True once the null-Salida update changes at least one row. That update
                ' changes every destination row with the chosen maximum CampoOrden, not only the
                ' copied row.
                If resp2 > 0 Then
                    Return True
                Else
                    ' **************************************************************
                    ' *** Ejecutando  la consulta para actualizar la Salida
                    ' **************************************************************
                    Dim sql3 As String = "Update [" & TablaDestino & "]  set  Salida=False Where " & CampoOrden & " in (Select max (" & CampoOrden & ") from [" & TablaDestino & "] where Salida='True')"
                    Dim cmd3 As New OleDbCommand(sql3, Coneccion)

                    Dim resp3 As Integer

                    resp3 = cmd3.ExecuteNonQuery

                    ' Overall, the result is True only when a row was copied and one of the two
                    ' updates changed something. If neither update changed anything, False is
                    ' returned even though the copied row stays in the destination.
                    If resp3 > 0 Then
                        Return True
                    Else
                        Return False
                    End If

                    Return False
                End If

            Else

                ' Reached when nothing was copied: no row of the destination is changed, and
                ' False is returned.
                Return False

                ' **************************************************************
                ' *** Ejecutando  la consulta para actualizar la Salida
                ' **************************************************************
                Dim sql2 As String = "Update [" & TablaDestino & "]  set  Salida=False Where " & CampoOrden & " in (Select max (" & CampoOrden & ") from [" & TablaDestino & "] where Salida='True')"
                Dim cmd2 As New OleDbCommand(sql2, Coneccion)

                Dim resp2 As Integer

                resp2 = cmd2.ExecuteNonQuery

                If resp2 > 0 Then
                    Return True
                Else
                    ' **********************************************************
                    ' *** Ejecutando  la consulta para actualizar la Salida
                    ' **********************************************************
                    Dim sql3 As String = "Update [" & TablaDestino & "]  set  Salida=False Where " & CampoOrden & " in (Select max (" & CampoOrden & ") from [" & TablaDestino & "] where Salida='True')"
                    Dim cmd3 As New OleDbCommand(sql3, Coneccion)

                    Dim resp3 As Integer

                    resp3 = cmd3.ExecuteNonQuery

                    If resp3 > 0 Then
                        Return True
                    Else
                        Return False
                    End If

                    Return False
                End If

                Return False

            End If

        Catch ex As Exception

        End Try


    End Function

    '****************************************************************************
    '*NOMBRE: Guardar_Tablas_Precarga(ByVal BDOrigen As String, ByVal BDDestino As String, ByVal TablaOrigen As String, ByVal TablaDestino As String) As Boolean
    '*DESCRIPCION: 
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function Guardar_Tablas_Precarga(ByVal BDOrigen As String, ByVal BDDestino As String, ByVal TablaOrigen As String, ByVal TablaDestino As String) As Boolean

        ' This method never opens the connection itself, so Coneccion must already be open. On a
        ' closed connection the first ExecuteNonQuery throws and the Catch below runs.
        Try

            ' Deletes every row of the destination table. The table is named without a database
            ' prefix, so it is found in the connection's own database.
            Dim sql1 As String = "DELETE  from [" & TablaDestino & "] "
            Dim CMD_Guardar3 As New OleDbCommand(sql1, Coneccion)

            Dim resp3 As Integer


            ' *************************************************************************
            ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
            ' *************************************************************************
            resp3 = CMD_Guardar3.ExecuteNonQuery

            ' The DELETE throws when it fails, so any count, zero for a destination that was
            ' already empty, means the destination is empty and the copy runs.
            If resp3 >= 0 Then

                ' The source table is prefixed with BDOrigen in brackets and read through the same
                ' connection, while the destination has no prefix. Columns are copied by position,
                ' so both tables need matching layouts.
                Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)

                Dim resp As Integer

                ' **************************************************************
                ' *** Ejecutando la consulta que sincroniza las biometricas
                ' **************************************************************
                resp = CMD_Guardar.ExecuteNonQuery

                ' A positive count means rows were copied and the destination now holds the
                ' source's rows.
                If resp > 0 Then

                    Return True

                Else

                    ' When the first copy inserts nothing, the same INSERT text runs a second
                    ' time. An empty source gives zero again and leads on to the deletes below.
                    Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                    Dim CMD_Guardar_b As New OleDbCommand(sql, Coneccion)

                    Dim resp_b As Integer
                    resp_b = CMD_Guardar_b.ExecuteNonQuery

                    If resp_b > 0 Then
                        Return True
                    Else

                        ' When both copies insert nothing, the destination is cleared once or
                        ' twice more. False is returned whatever those DELETEs report.
                        Dim sql_c As String = "DELETE  from [" & TablaDestino & "] "
                        Dim CMD_Guardar_c As New OleDbCommand(sql_c, Coneccion)

                        Dim resp_c As Integer

                        resp_c = CMD_Guardar_c.ExecuteNonQuery

                        If resp_c > 0 Then
                            Return False
                        Else

                            Dim sql_d As String = "DELETE  from [" & TablaDestino & "] "
                            Dim CMD_Guardar_d As New OleDbCommand(sql_d, Coneccion)

                            Dim resp_d As Integer

                            resp_d = CMD_Guardar_d.ExecuteNonQuery

                            If resp_d > 0 Then
                                Return False
                            Else
                                Return False
                            End If

                        End If

                        Return False

                    End If

                End If

                Return False

            Else

                ' This branch is taken only when the first DELETE reports a negative count. The
                ' delete is rebuilt and run again, and the copy follows only when this second run
                ' removes rows.
                CMD_Guardar3 = New OleDbCommand(sql1, Coneccion)

                ' *************************************************************************
                ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                ' *************************************************************************
                resp3 = CMD_Guardar3.ExecuteNonQuery

                If resp3 > 0 Then

                    Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                    Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)

                    Dim resp As Integer

                    ' **************************************************************
                    ' *** Ejecutando la consulta que sincroniza las biometricas
                    ' **************************************************************
                    resp = CMD_Guardar.ExecuteNonQuery

                    If resp > 0 Then

                        Return True

                    Else

                        Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                        Dim CMD_Guardar_b As New OleDbCommand(sql, Coneccion)

                        Dim resp_b As Integer
                        resp_b = CMD_Guardar_b.ExecuteNonQuery

                        If resp_b > 0 Then
                            Return True
                        Else

                            Dim sql_c As String = "DELETE  from [" & TablaDestino & "] "
                            Dim CMD_Guardar_c As New OleDbCommand(sql_c, Coneccion)

                            Dim resp_c As Integer

                            resp_c = CMD_Guardar_c.ExecuteNonQuery

                            If resp_c > 0 Then
                                Return False
                            Else
                                CMD_Guardar_c = New OleDbCommand(sql_c, Coneccion)

                                resp_c = CMD_Guardar_c.ExecuteNonQuery

                                If resp_c > 0 Then
                                    Return False
                                Else
                                    Return False
                                End If
                                Return False
                            End If

                            Return False

                        End If

                        Return False

                    End If

                    Return False

                Else
                    ' A third delete runs when the second also removed nothing. Its branch repeats
                    ' the copy sequence above; if this delete removes nothing too, the method
                    ' returns False.
                    CMD_Guardar3 = New OleDbCommand(sql1, Coneccion)

                    ' *************************************************************************
                    ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                    ' *************************************************************************
                    resp3 = CMD_Guardar3.ExecuteNonQuery

                    If resp3 > 0 Then

                        Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                        Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)

                        Dim resp As Integer

                        ' **************************************************************
                        ' *** Ejecutando la consulta que sincroniza las biometricas
                        ' **************************************************************
                        resp = CMD_Guardar.ExecuteNonQuery

                        If resp > 0 Then

                            Return True

                        Else

                            Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                            Dim CMD_Guardar_b As New OleDbCommand(sql, Coneccion)

                            Dim resp_b As Integer
                            resp_b = CMD_Guardar_b.ExecuteNonQuery

                            If resp_b > 0 Then
                                Return True
                            Else

                                Dim sql_c As String = "DELETE  from [" & TablaDestino & "] "
                                Dim CMD_Guardar_c As New OleDbCommand(sql_c, Coneccion)

                                Dim resp_c As Integer

                                resp_c = CMD_Guardar_c.ExecuteNonQuery

                                If resp_c > 0 Then
                                    Return False
                                Else
                                    CMD_Guardar_c = New OleDbCommand(sql_c, Coneccion)

                                    resp_c = CMD_Guardar_c.ExecuteNonQuery

                                    If resp_c > 0 Then
                                        Return False
                                    Else
                                        Return False
                                    End If
                                    Return False
                                End If

                                Return False

                            End If

                            Return False

                        End If

                        Return False

                    End If
                    Return False
                End If
                Return False
            End If

            Return False

        Catch ex As Exception

            ' On any exception, the destination is emptied again with up to three DELETE
            ' attempts. When the first of these removes rows, the copy runs once more and its
            ' count decides the result. Exceptions raised here reach the caller.
            Dim sql1 As String = "DELETE  from [" & TablaDestino & "] "
            Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
            Dim CMD_Guardar As OleDbCommand
            Dim CMD_Guardar3 As New OleDbCommand(sql1, Coneccion)

            Dim resp3 As Integer

            ' *************************************************************************
            ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
            ' *************************************************************************
            resp3 = CMD_Guardar3.ExecuteNonQuery

            If resp3 > 0 Then

                CMD_Guardar = New OleDbCommand(sql, Coneccion)
                Return CMD_Guardar.ExecuteNonQuery > 0

            Else
                CMD_Guardar3 = New OleDbCommand(sql1, Coneccion)

                ' *************************************************************************
                ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                ' *************************************************************************
                resp3 = CMD_Guardar3.ExecuteNonQuery

                If resp3 > 0 Then
                    CMD_Guardar = New OleDbCommand(sql, Coneccion)


                Else

                    CMD_Guardar3 = New OleDbCommand(sql1, Coneccion)

                    ' *************************************************************************
                    ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                    ' *************************************************************************
                    resp3 = CMD_Guardar3.ExecuteNonQuery

                    If resp3 > 0 Then
                        CMD_Guardar = New OleDbCommand(sql, Coneccion)


                    Else

                        Return False

                    End If

                    Return False

                End If

                Return False

            End If

        End Try

        Return False

    End Function

    '****************************************************************************
    '*NOMBRE: Guardar_Tablas_Root(ByVal BDOrigen As String, ByVal BDDestino As String, ByVal TablaOrigen As String, ByVal TablaDestino As String) As Boolean
    '*DESCRIPCION:
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function Guardar_Tablas_Root(ByVal BDOrigen As String, ByVal BDDestino As String, ByVal TablaOrigen As String, ByVal TablaDestino As String) As Boolean

        ' Built once and reused: the fallbacks below run this same command again when a first copy
        ' inserts nothing. The Catch rebuilds it from the same text.
        Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
        Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)

        Dim resp As Integer

        ' Unlike Guardar_Tablas_Precarga, this method opens a closed connection itself. It does so
        ' outside the Try, so a failure to open reaches the caller.
        If Coneccion.State = ConnectionState.Closed Then Coneccion.Open()

        Try

            Dim sql1 As String = "DELETE  from [" & TablaDestino & "] "
            Dim CMD_Guardar3 As New OleDbCommand(sql1, Coneccion)

            Dim resp3 As Integer

            ' *************************************************************************
            ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
            ' *************************************************************************
            resp3 = CMD_Guardar3.ExecuteNonQuery

            ' A positive count means the destination held rows that are now removed. Zero means it
            ' was already empty; both cases go on to a copy.
            If resp3 > 0 Then

                Dim sql4 As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                Dim CMD_Guardar4 As New OleDbCommand(sql4, Coneccion)

                Dim resp4 As Integer

                ' **************************************************************
                ' *** Ejecutando la consulta que sincroniza las biometricas
                ' **************************************************************
                resp4 = CMD_Guardar4.ExecuteNonQuery

                If resp4 > 0 Then

                    Return True

                Else

                    ' When the first copy inserts nothing, the prebuilt command with the same text
                    ' runs, then once more through CMD_Guardar_b. If all three inserts return
                    ' zero, the result is False.
                    resp = CMD_Guardar.ExecuteNonQuery

                    If resp > 0 Then

                        Return True

                    Else

                        Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                        Dim CMD_Guardar_b As New OleDbCommand(sql, Coneccion)

                        Dim resp_b As Integer
                        resp_b = CMD_Guardar_b.ExecuteNonQuery

                        If resp_b > 0 Then
                            Return True
                        Else
                            Return False
                        End If
                        Return False
                    End If
                    Return False

                End If
                Return False

            Else

                ' Nothing was deleted, so the destination was already empty and the copy runs with
                ' no second delete.
                Dim sql4 As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                Dim CMD_Guardar4 As New OleDbCommand(sql4, Coneccion)

                Dim resp4 As Integer

                ' **************************************************************
                ' *** Ejecutando la consulta que sincroniza las biometricas
                ' **************************************************************
                resp4 = CMD_Guardar4.ExecuteNonQuery

                If resp4 > 0 Then

                    Return True

                Else
                    ' When this copy inserts nothing, the destination is cleared again. If that
                    ' DELETE removes rows, one further copy runs.
                    Dim sql1_a As String = "DELETE  from [" & TablaDestino & "] "
                    Dim CMD_Guardar3_a As New OleDbCommand(sql1_a, Coneccion)

                    Dim resp3_a As Integer

                    resp3_a = CMD_Guardar3_a.ExecuteNonQuery

                    If resp3_a > 0 Then

                        Dim sql4_a As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                        Dim CMD_Guardar4_a As New OleDbCommand(sql4_a, Coneccion)

                        Dim resp4_a As Integer

                        ' **************************************************************
                        ' *** Ejecutando la consulta que sincroniza las biometricas
                        ' **************************************************************
                        resp4_a = CMD_Guardar4_a.ExecuteNonQuery


                    Else

                        ' When the delete removed nothing, the prebuilt copy runs, then
                        ' CMD_Guardar_b with the same text. The first positive count returns True;
                        ' if both insert nothing, the result is False.
                        resp = CMD_Guardar.ExecuteNonQuery

                        If resp > 0 Then

                            Return True

                        Else

                            Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                            Dim CMD_Guardar_b As New OleDbCommand(sql, Coneccion)

                            Dim resp_b As Integer
                            resp_b = CMD_Guardar_b.ExecuteNonQuery

                            If resp_b > 0 Then
                                Return True
                            Else
                                Return False
                            End If

                        End If

                        Return False

                    End If

                    Return False
                End If

                Return False

            End If

        Catch ex As Exception

            ' On any exception, the destination is emptied and the copy runs once more, so rows
            ' left in it are not copied twice. If that inserts nothing, the destination is
            ' emptied and copied again. Exceptions inside this Catch reach the caller.
            Call New OleDbCommand("DELETE  from [" & TablaDestino & "] ", Coneccion).ExecuteNonQuery()
            CMD_Guardar = New OleDbCommand(sql, Coneccion)

            resp = CMD_Guardar.ExecuteNonQuery

            If resp > 0 Then

                Return True

            Else
                Dim sql1 As String = "DELETE  from [" & TablaDestino & "] "
                Dim CMD_Guardar3 As New OleDbCommand(sql1, Coneccion)

                Dim resp3 As Integer

                resp3 = CMD_Guardar3.ExecuteNonQuery

                If resp3 > 0 Then

                    Dim sql4_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                    Dim CMD_Guardar4_b As New OleDbCommand(sql4_b, Coneccion)

                    Dim resp4_b As Integer

                    ' **************************************************************
                    ' *** Ejecutando la consulta que sincroniza las biometricas
                    ' **************************************************************
                    resp4_b = CMD_Guardar4_b.ExecuteNonQuery

                    If resp4_b > 0 Then

                        Return True

                    Else

                        ' If the copy in this branch also inserts nothing, one or two DELETEs
                        ' clear the destination. The result is False whatever they report.
                        Dim sql1_b As String = "DELETE  from [" & TablaDestino & "] "
                        Dim CMD_Guardar3_b As New OleDbCommand(sql1_b, Coneccion)

                        Dim resp3_b As Integer

                        resp3_b = CMD_Guardar3_b.ExecuteNonQuery

                        If resp3_b > 0 Then

                            Return False

                        Else
                            Dim sql1_c As String = "DELETE  from [" & TablaDestino & "] "
                            Dim CMD_Guardar3_c As New OleDbCommand(sql1_c, Coneccion)

                            Dim resp3_c As Integer

                            resp3_c = CMD_Guardar3_c.ExecuteNonQuery

                            If resp3_c > 0 Then

                                Return False

                            Else
                                Return False
                            End If

                            Return False

                        End If

                        Return False

                    End If

                    Return False


                Else

                    ' Reached when the second delete in the Catch removed nothing. It runs the
                    ' same copy as the branch above, and a zero count leads to one more DELETE and
                    ' a False result.
                    Dim sql4_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                    Dim CMD_Guardar4_b As New OleDbCommand(sql4_b, Coneccion)

                    Dim resp4_b As Integer

                    ' **************************************************************
                    ' *** Ejecutando la consulta que sincroniza las biometricas
                    ' **************************************************************
                    resp4_b = CMD_Guardar4_b.ExecuteNonQuery

                    If resp4_b > 0 Then

                        Return True

                    Else

                        Dim sql1_b As String = "DELETE  from [" & TablaDestino & "] "
                        Dim CMD_Guardar3_b As New OleDbCommand(sql1_b, Coneccion)

                        Dim resp3_b As Integer

                        resp3_b = CMD_Guardar3_b.ExecuteNonQuery

                        If resp3_b > 0 Then

                            Return False

                        Else
                            Return False
                        End If

                        Return False

                    End If

                    Return False

                End If

                Return False

            End If

            Return False

        End Try

    End Function


    '****************************************************************************
    '*NOMBRE: Borrar_Tabla_Verificacion_Root2(ByVal BDOrigen As String, ByVal BDDestino As String, ByVal TablaOrigen As String, ByVal TablaDestino As String)
    '*DESCRIPCION: 
    '*RETORNO: Boolean
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Function Borrar_Tabla_Verificacion_Root2(ByVal BDOrigen As String, ByVal BDDestino As String, ByVal TablaOrigen As String, ByVal TablaDestino As String) As Boolean


        ' Whatever the name says, this method empties the destination and copies the source into
        ' it, the same steps as Guardar_Tablas_Root. A closed connection is opened first, outside
        ' the Try, so a failure to open is not handled by the Catch.
        If Coneccion.State = ConnectionState.Closed Then Coneccion.Open()

        Try

            Dim sql1 As String = "DELETE  from [" & TablaDestino & "] "
            Dim CMD_Guardar3 As New OleDbCommand(sql1, Coneccion)

            Dim resp3 As Integer

            ' *************************************************************************
            ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
            ' *************************************************************************
            resp3 = CMD_Guardar3.ExecuteNonQuery

            ' Rows were removed, so the copy runs. If it inserts nothing, the same INSERT is
            ' retried once, and False comes back only when both copies are empty.
            If resp3 > 0 Then

                Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)

                Dim resp As Integer

                ' **************************************************************
                ' *** Ejecutando la consulta que sincroniza las biometricas
                ' **************************************************************
                resp = CMD_Guardar.ExecuteNonQuery

                If resp > 0 Then

                    Return True

                Else
                    Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                    Dim CMD_Guardar_b As New OleDbCommand(sql_b, Coneccion)

                    Dim resp_b As Integer
                    resp_b = CMD_Guardar_b.ExecuteNonQuery

                    If resp_b > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                    Return False
                End If
                Return False

            Else

                ' Nothing was deleted, which means the destination was already empty, so the copy
                ' runs directly.
                Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)

                Dim resp As Integer

                ' **************************************************************
                ' *** Ejecutando la consulta que sincroniza las biometricas
                ' **************************************************************
                resp = CMD_Guardar.ExecuteNonQuery

                If resp > 0 Then

                    Return True

                Else

                    ' The copy inserted nothing, so the destination is cleared again. If rows were
                    ' removed, False is returned at once with no further copy. Otherwise one more
                    ' copy decides, and if it is also empty a final DELETE runs before False.
                    Dim sql1_c As String = "DELETE  from [" & TablaDestino & "] "
                    Dim CMD_Guardar3_c As New OleDbCommand(sql1_c, Coneccion)

                    Dim resp3_c As Integer

                    ' *************************************************************************
                    ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                    ' *************************************************************************
                    resp3_c = CMD_Guardar3_c.ExecuteNonQuery

                    If resp3_c > 0 Then

                        Return False


                    Else


                        Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                        Dim CMD_Guardar_b As New OleDbCommand(sql_b, Coneccion)

                        Dim resp_b As Integer
                        resp_b = CMD_Guardar_b.ExecuteNonQuery

                        If resp_b > 0 Then
                            Return True
                        Else

                            Dim sql1_d As String = "DELETE  from [" & TablaDestino & "] "
                            Dim CMD_Guardar3_d As New OleDbCommand(sql1_d, Coneccion)

                            Dim resp3_d As Integer

                            ' *************************************************************************
                            ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                            ' *************************************************************************
                            resp3_d = CMD_Guardar3_d.ExecuteNonQuery

                            If resp3_d > 0 Then

                                Return False


                            Else
                                Return False
                            End If

                            Return False

                        End If

                    End If
                    Return False

                End If

                Return False

            End If

        Catch ex As Exception



            ' On any exception, the destination is emptied before the copy runs again, so rows
            ' left in it are not copied twice.
            Call New OleDbCommand("DELETE  from [" & TablaDestino & "] ", Coneccion).ExecuteNonQuery()
            Dim sql As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
            Dim CMD_Guardar As New OleDbCommand(sql, Coneccion)

            Dim resp As Integer

            ' **************************************************************
            ' *** Ejecutando la consulta que sincroniza las biometricas
            ' **************************************************************
            resp = CMD_Guardar.ExecuteNonQuery

            If resp > 0 Then

                Return True

            Else

                ' In the Catch, a copy that inserts nothing is followed by the same steps as the
                ' Try branch above. A delete that removes rows returns False; otherwise one more
                ' copy runs.
                Dim sql1_c As String = "DELETE  from [" & TablaDestino & "] "
                Dim CMD_Guardar3_c As New OleDbCommand(sql1_c, Coneccion)

                Dim resp3_c As Integer

                ' *************************************************************************
                ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                ' *************************************************************************
                resp3_c = CMD_Guardar3_c.ExecuteNonQuery

                If resp3_c > 0 Then

                    Return False


                Else


                    Dim sql_b As String = "INSERT INTO [" & TablaDestino & "] SELECT * from [" & BDOrigen & "].[" & TablaOrigen & "]"
                    Dim CMD_Guardar_b As New OleDbCommand(sql_b, Coneccion)

                    Dim resp_b As Integer
                    resp_b = CMD_Guardar_b.ExecuteNonQuery

                    If resp_b > 0 Then

                        Return True

                    Else


                        Dim sql1_d As String = "DELETE  from [" & TablaDestino & "] "
                        Dim CMD_Guardar3_d As New OleDbCommand(sql1_d, Coneccion)

                        Dim resp3_d As Integer

                        ' *************************************************************************
                        ' *** Eliminando los datos de la Biometricas existentes BD de Verificación
                        ' *************************************************************************
                        resp3_d = CMD_Guardar3_d.ExecuteNonQuery

                        If resp3_d > 0 Then

                            Return False


                        Else


                            Return False

                        End If

                        Return False

                    End If

                End If


                Return False

            End If

            Return False
        End Try

    End Function

#End Region

#Region " Funciones Propias del Sistema Accedan a las BD "


    '****************************************************************************
    '*NOMBRE: ActualizarPuntoInfo
    '*DESCRIPCION: Actualizar los datos del equipo del punto
    '*RETORNO: Null
    '*PARAMETROS:
    '*      Entrada: 	
    '*      Salida:      
    '*MODIFICACIONES:
    '****************************************************************************
    Public Sub ActualizarPuntoInfo(ByVal CodPunto As String, ByVal IPPunto As String, ByVal OSPunto As String, _
                                    ByVal EventoDescripcion As String, ByVal UserName As String)
        Dim qry As String

        ' The five ? marks are bound in this order: IP, OS, UserName into EsclavoNombre,
        ' EventoDescripcion into EsclavoSesion, then the point code for the WHERE clause. The
        ' AddWithValue calls below must keep that order.
        qry = "UPDATE configuracion_sistema" _
            & " SET EsclavoIP = ?," _
            & " EsclavoOS = ?," _
            & " EsclavoNombre = ?," _
            & " EsclavoSesion = ?" _
            & " WHERE Id_Punto = ? "

        Dim cmd As New OleDbCommand(qry, Coneccion)
        cmd.Parameters.AddWithValue("@EsclavoIP", If(IPPunto, String.Empty))
        cmd.Parameters.AddWithValue("@EsclavoOS", If(OSPunto, String.Empty))
        cmd.Parameters.AddWithValue("@EsclavoNombre", If(UserName, String.Empty))
        cmd.Parameters.AddWithValue("@EsclavoSesion", If(EventoDescripcion, String.Empty))
        cmd.Parameters.AddWithValue("@Id_Punto", If(CodPunto, String.Empty))
        Dim resp As Integer

        ' The connection is opened when needed and left open, as in the other write methods. An
        ' unknown point code updates no rows and raises no error.
        If Coneccion.State = ConnectionState.Closed Then Coneccion.Open()

        resp = cmd.ExecuteNonQuery

    End Sub



#End Region

End Class
 
