Imports System.Data.OleDb

''' <summary>
''' Uploads pending records from the tables listed in Tablas over the shared OleDb connection to a
''' web service. Insertar_Registros fetches a server ID for each row that has none and writes it
''' back. Actualizar_Registros sends rows changed since fecha_filtro as a compressed DataSet. Both
''' do nothing and return True when Conexion is not open.
''' </summary>
Public Class MxCl_SincSubida
    Public idPuntoSB As String = "" ''identificador del nodo
    Public PassPuntoSB As String = ""  ''pass de sincronizacion
    Public Conexion As OleDb.OleDbConnection ''conexion a la base
    ''' <summary>
    ''' CDate(Nothing) is the default Date, which Actualizar_Registros reads as "no date filter", so
    ''' every row is sent.
    ''' </summary>
    Public fecha_filtro As Date = CDate(Nothing)
    Public AuxFechaHoraStr As String = ""
    ''' <summary>
    ''' Written into FECHAACTUALIZACION on each row that Insertar_Registros marks; set it before
    ''' calling.
    ''' </summary>
    Public fecha_servidor As Date

    Private objConf As MxStdBioSign.MxCL_ConfXML
    ''' <summary>
    ''' A null ID_SERVIDOR marks a row as not yet uploaded; Insertar_Registros fills it in, so that
    ''' row drops out of the next traer_Consulta.
    ''' </summary>
    Private Columna_Filtro As String = "ID_SERVIDOR"
    Private Tablas As New Collection
    Public Id_Punto As Long = 0
    Public Password As String = ""
    'Estas configuraciones permiten la sincronizacion usando una 
    'coleccion de direcciones ip del servidor 
    Private urlWsMxBiox As String = "/webservice/wsMxBiox_30.asmx"
    Private protocolWsMxBiox As String = "http://"
    ''' <summary>
    ''' When non-blank, the service URL becomes protocol + this host + urlWsMxBiox; when blank, the
    ''' proxy's own URL is kept.
    ''' </summary>
    Public urlBaseMxBiox As String = ""

    Private Key_Sincronizacion As String = "ID_SERVIDOR"
    Private Key_Flag As String = "FECHAACTUALIZACION"

    ''' <summary>
    ''' The connection is stored, not opened or closed here; callers must open it before either
    ''' method, or nothing is synced.
    ''' </summary>
    Public Sub New(ByRef objConeccion As OleDb.OleDbConnection, ByRef oConfXml As MxStdBioSign.MxCL_ConfXML, ByVal IdPunto As String, ByVal PassPunto As String)
        Conexion = objConeccion
        objConf = oConfXml
        idPuntoSB = IdPunto
        PassPuntoSB = PassPunto
        'Declarando las tablas a sincronizar
        Tablas.Add("MX13_REG_EVENTO", "MX13_REG_EVENTO")
        ' Tables are processed in the order added; adding the same name as a key twice would make
        ' Collection.Add throw.
        Tablas.Add("MX12_EVNT_FALLIDO", "MX12_EVNT_FALLIDO")
        Tablas.Add("MX21_EVNT_NOASIGN", "MX21_EVNT_NOASIGN")

    End Sub

#Region " Metodos de Sincronización "

    Public Function Insertar_Registros(Optional ByRef Objeto_Log As MxStdBioSign.MxCL_ConfXML = Nothing) As Boolean
        Dim strTabla As String = ""
        Dim Strsql As String = ""
        Dim strWhere As String = ""
        Dim rwRegistro As DataRow
        Dim dtTabla As DataTable
        Dim objDataColumn As DataColumn
        Dim cmdComando As OleDbCommand
        Dim tranDatos As OleDbTransaction
        Dim sencillo As Long = 0
        Insertar_Registros = True
        Try
            If Conexion.State = ConnectionState.Open Then
                Dim objWS As New wsMxBiox.wsMxBiox_30
                ' Enumerating the Collection yields the stored values, which are the table names.
                For Each strTabla In Tablas
                    strWhere = ""
                    dtTabla = New DataTable()
                    ' Gets the rows still missing a server ID, with the primary key info that the
                    ' WHERE clause below is built from.
                    dtTabla = traer_Consulta(strTabla.Trim())
                    Strsql = "Update " & strTabla
                    Strsql = Strsql & " Set " & Key_Sincronizacion & "=? , "
                    Strsql = Strsql & Key_Flag & "=? "
                    Strsql &= " Where "
                    For Each objDataColumn In dtTabla.PrimaryKey
                        strWhere = strWhere & objDataColumn.ColumnName & "=? and "
                    Next
                    ' A table with no primary key is skipped, since its rows could not be
                    ' addressed one by one.
                    If strWhere.Length = 0 Then Continue For
                    ' Trims the trailing "and ": with keys A and B, "A=? and B=? and " becomes
                    ' "A=? and B=? ".
                    strWhere = Microsoft.VisualBasic.Left(strWhere, strWhere.Length - 4)
                    Strsql &= strWhere
                    For Each rwRegistro In dtTabla.Rows
                        'Creando la url del webservice
                        If urlBaseMxBiox.Trim() <> "" Then objWS.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
                        ' One service call per row returns a new server ID; 0 ends the method with
                        ' False, leaving this row and all later rows with a null ID for the next
                        ' run.
                        sencillo = objWS.MxBiox_Registros(strTabla.Trim(), idPuntoSB, PassPuntoSB)
                        If sencillo = 0 Then
                            Insertar_Registros = False
                            Exit Function
                        Else
                            Insertar_Registros = True
                            Try
                                ' Each row is written in its own transaction, so rows already
                                ' updated stay committed if a later one fails.
                                tranDatos = Conexion.BeginTransaction
                                cmdComando = New OleDbCommand(Strsql, Conexion, tranDatos)
                                ' OleDb binds ? placeholders by position, so parameters go in the
                                ' SQL's order: server ID, date, then the key columns in PrimaryKey
                                ' order.
                                cmdComando.Parameters.Add(Key_Sincronizacion, sencillo)
                                cmdComando.Parameters.Add(Key_Flag, fecha_servidor).OleDbType = Data.OleDb.OleDbType.Date
                                For Each objDataColumn In dtTabla.PrimaryKey
                                    cmdComando.Parameters.Add(objDataColumn.ColumnName, rwRegistro(objDataColumn.ColumnName))
                                Next
                                cmdComando.ExecuteNonQuery()
                                cmdComando.Dispose()
                                cmdComando = Nothing
                                tranDatos.Commit()
                            Catch ex As Exception
                                Try
                                    ' Rollback may fail itself; that error is swallowed so the
                                    ' logging below still runs.
                                    If Not IsNothing(tranDatos) Then tranDatos.Rollback()
                                Catch
                                End Try
                                Insertar_Registros = False

                                If Not IsNothing(Objeto_Log) Then
                                    Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
                                    Objeto_Log.EscribirLogs(" Error localizado en la sincronizacion de subida metodo Insertar_Registros.", _MxTipoLog.AvisoControlado)
                                    Objeto_Log.EscribirLogs(" No puede generarse el ID de servidor del registro. ", _MxTipoLog.AvisoControlado)
                                    Objeto_Log.EscribirLogs(" Detalle del Registro: ", _MxTipoLog.AvisoControlado)
                                    Objeto_Log.EscribirLogs(String.Format("Tabla :{0}.", strTabla), _MxTipoLog.AvisoControlado)
                                    If Not IsNothing(sencillo) Then
                                        Objeto_Log.EscribirLogs(String.Format("ID de Servidor :{0}.", sencillo.ToString()), _MxTipoLog.AvisoControlado)
                                    Else
                                        Objeto_Log.EscribirLogs("ID de Servidor :Sin Generarse.", _MxTipoLog.AvisoControlado)
                                    End If
                                    If Not IsNothing(dtTabla) Then
                                        If dtTabla.PrimaryKey.GetLength(0) > 0 Then
                                            ' Only the first key column's value is logged, even
                                            ' for multi-column keys.
                                            Objeto_Log.EscribirLogs(String.Format("ID de Registro :{0}.", _
                                                 rwRegistro(dtTabla.PrimaryKey(0).ColumnName)), _MxTipoLog.AvisoControlado)
                                        Else
                                            Objeto_Log.EscribirLogs("ID de Registro : con problemas.", _MxTipoLog.AvisoControlado)
                                        End If
                                    End If
                                    Objeto_Log.EscribirLogs(String.Format("Detalle de Error :{0}.", ex.Message), _MxTipoLog.AvisoControlado)
                                    Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
                                End If
                            End Try
                            tranDatos = Nothing
                        End If
                    Next
                    dtTabla = Nothing
                Next
                objWS = Nothing

            End If
        Catch ex As Exception
            ' Any error outside the per-row update, such as a failed service call, ends all
            ' remaining tables with False.
            Insertar_Registros = False
            If Not IsNothing(Objeto_Log) Then
                Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(" Error localizado en la sincronizacion de subida metodo Insertar_Registros.", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(" No puede generarse el ID de servidor del registro. ", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(String.Format("Detalle de Error :{0}.", ex.Message), _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Reads each listed table, whole or filtered by FECHAACTUALIZACION, into a DataSet of tables
    ''' named in upper case, then sends it compressed in one call with both credential pairs. The
    ''' result is the service's return value, True when no table has rows, and False on any
    ''' exception.
    ''' </summary>
    Public Function Actualizar_Registros(Optional ByRef Objeto_Log As MxStdBioSign.MxCL_ConfXML = Nothing) As Boolean
        Dim strSql As String = ""
        Dim strTabla As String
        Dim dadTabla As OleDbDataAdapter
        Dim dtsTabla As DataSet
        Dim dttData As DataTable

        Actualizar_Registros = True

        Try
            If Conexion.State = ConnectionState.Open Then
                dtsTabla = New DataSet
                For Each strTabla In Tablas

                    strSql = "Select * From " & strTabla.Trim().ToUpper()

                    ' Compared against the default Date; any other value adds the filter.
                    If fecha_filtro <> Nothing Then
                        strSql &= " Where " & Key_Flag & " >= ?"
                    End If
                    dttData = New DataTable(strTabla.Trim().ToUpper)
                    dadTabla = New OleDbDataAdapter(strSql, Conexion)
                    dadTabla.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    If fecha_filtro <> Nothing Then
                        ' The filter starts one minute early: with fecha_filtro at 10:30, rows
                        ' stamped 10:29 or later are sent.
                        dadTabla.SelectCommand.Parameters.Add(Key_Flag, fecha_filtro.AddMinutes(-1)).OleDbType = Data.OleDb.OleDbType.Date
                    End If
                    dadTabla.Fill(dttData)
                    dadTabla.Dispose()
                    dadTabla = Nothing

                    ' Empty tables are left out, so the service only receives tables with rows.
                    If dttData.Rows.Count > 0 Then
                        dtsTabla.Tables.Add(dttData)
                    End If

                    dttData.Dispose()
                    dttData = Nothing

                Next
                ' With no rows anywhere, no call is made and the result stays True.
                If dtsTabla.Tables.Count > 0 Then
                    Dim objetoWS As New wsMxBiox.wsMxBiox_30
                    'Creando la url del webservice
                    If urlBaseMxBiox.Trim() <> "" Then objetoWS.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox

                    Actualizar_Registros = objetoWS.MxBioSign_EntradaCliente(MxStdBioSign.MxCL_Compresion.CompressDataSet(dtsTabla), Id_Punto, Password, idPuntoSB, PassPuntoSB)
                    objetoWS.Dispose()
                    objetoWS = Nothing
                Else
                    Actualizar_Registros = True
                End If
                dtsTabla.Dispose()
                dtsTabla = Nothing

            End If
        Catch ex As Exception
            If Not IsNothing(Objeto_Log) Then
                Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(" Error localizado en la sincronizacion de subida metodo Actualizar_Registros.", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(" No pueden actualizarse los registros. ", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(String.Format("Detalle de Error :{0}.", ex.Message), _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
            End If
            Actualizar_Registros = False
        End Try

    End Function

    ''' <summary>
    ''' Returns rows whose ID_SERVIDOR is null, with the schema's primary key loaded through
    ''' AddWithKey. When the connection is closed or the query fails, an empty table is returned,
    ''' and a failure is logged through objConf if it is set.
    ''' </summary>
    Private Function traer_Consulta(ByVal nombre_tabla As String) As DataTable
        Dim strsql As String
        Dim objDat As OleDbDataAdapter
        Dim objDt As DataTable
        objDt = New DataTable()
        Try
            If Conexion.State = ConnectionState.Open Then
                ' The table name is joined into the SQL text as it is; it comes from Tablas.
                strsql = "SELECT * FROM " & nombre_tabla & " WHERE " & Columna_Filtro & " is null"
                objDat = New OleDbDataAdapter(strsql, Conexion)
                objDat.MissingSchemaAction = MissingSchemaAction.AddWithKey
                objDat.Fill(objDt)
            End If
            Return objDt
        Catch ex As Exception
            If Not IsNothing(objConf) Then
                objConf.EscribirLogs(String.Format("Error al consultar la tabla {0}: {1}.", nombre_tabla, ex.Message), _MxTipoLog.AvisoControlado)
            End If
            Return objDt
        End Try
    End Function
#End Region


End Class
