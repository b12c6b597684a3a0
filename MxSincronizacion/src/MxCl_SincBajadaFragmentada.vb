Imports System.Data.OleDb
''' <summary>
''' Downloads a client's data from the wsMxBiox_40 SOAP service and merges it into the tables of a
''' local OleDb database, and records progress in MX66_PROCESOS. TablasSincronizacion gets the table
''' list the service offers and keeps only the names that exist locally. Descargar_Tabla returns the
''' ARCHIVO_ENVIOS values the service lists for a table. SincronizarArchivoTabla downloads the rows
''' for one table and file name and upserts them by primary key. Each service call sends Id_Punto
''' and Clave_Punto from the constructor and uses urlBaseMxBiox when it is filled in. obx_Conexion
''' is shared, and most methods check that it is open and skip their work when it is not.
''' </summary>
Public Class MxCl_SincBajadaFragmentada
    Public obx_Conexion As OleDbConnection
    Public Fecha_Filtro = Nothing
    ''' <summary>
    ''' Sent as the third argument of the Inicio and Fragmentacion requests, while the Consulta
    ''' request sends Nothing in that position.
    ''' </summary>
    Public AuxFechaHoraStr As String = ""
    Private Id_Cliente As Long = 0
    Private usuario As String = ""
    Private clave As String = ""
    Public Id_Punto As Long = 0
    Public Clave_Punto As String = ""
    Private protocolWsMxBiox As String = "http://"
    Private urlWsMxBiox As String = "/webservice/wsMxBiox_40.asmx"
    ''' <summary>
    ''' When non-blank, each service call replaces the proxy's default address with
    ''' protocolWsMxBiox, this value and urlWsMxBiox joined in that order; when blank or spaces
    ''' only, the proxy keeps its own address.
    ''' </summary>
    Public urlBaseMxBiox As String = ""
    Public RutaLog As String
    Private obx_Configuracion As MxStdBioSign.MxCL_ConfXML
    ''' <summary>
    ''' Set by TablasSincronizacion: True when the service returned a DataSet, False when it
    ''' returned Nothing; a closed connection or an exception leaves it unchanged.
    ''' </summary>
    Public bSincronizacion As Boolean = False
    Private DsWork As System.Data.DataSet

    ''' <summary>
    ''' IdPunto must be numeric text or CLng throws; the client id comes from the configuration
    ''' object and goes into every request except the Inicio one.
    ''' </summary>
    Sub New(ByRef ConeccionSQL As OleDbConnection, ByVal Objeto_Configuracion As MxStdBioSign.MxCL_ConfXML, ByVal IdPunto As String, ByVal ClavePunto As String)
        obx_Conexion = ConeccionSQL
        obx_Configuracion = Objeto_Configuracion
        Id_Cliente = obx_Configuracion.IDCliente
        DsWork = New DataSet()
        Id_Punto = CLng(IdPunto)
        Clave_Punto = ClavePunto
    End Sub

    ''' <summary>
    ''' Returns the Boolean answer of the service's VaciarCarpeta operation for this point and
    ''' client; any exception, including a network error, is returned as False.
    ''' </summary>
    Public Function IniciarSincronizacion() As Boolean
        IniciarSincronizacion = False
        Try
            Dim Obj_WsMxBiox As New MxWs_Sincronizacion.wsMxBiox_40
            If urlBaseMxBiox.Trim <> "" Then
                Obj_WsMxBiox.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
            End If
            IniciarSincronizacion = Obj_WsMxBiox.MxBioSign_VaciarCarpeta(Id_Punto, Clave_Punto, Id_Cliente)
        Catch ex As Exception
            IniciarSincronizacion = False
        End Try
    End Function

    Public Function EnviarConfirmacion(ByVal Nombre_Archivo As String) As Boolean
        EnviarConfirmacion = False
        Try
            Dim Obj_WsMxBiox As New MxWs_Sincronizacion.wsMxBiox_40
            If urlBaseMxBiox.Trim <> "" Then
                Obj_WsMxBiox.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
            End If
            EnviarConfirmacion = Obj_WsMxBiox.MxBioSign_LimpiaArchivo(Id_Punto, Clave_Punto, Id_Cliente, Nombre_Archivo)
        Catch ex As Exception
            EnviarConfirmacion = False
        End Try
    End Function

    ''' <summary>
    ''' Each kept name is added with itself as key, so a name listed twice makes Collection.Add
    ''' throw. Unlike the other service methods, errors here propagate to the caller. When the
    ''' connection is closed or the service returns no DataSet, the collection is never created and
    ''' Nothing is returned.
    ''' </summary>
    Public Function TablasSincronizacion() As Collection
        Dim DtbWork As New DataTable
        Dim DtvWork As DataView
        Dim DstWork As DataSet
        Dim NdeWork As Xml.XmlNodeList
        Dim NodeWork As Xml.XmlNode
        Dim XmlWork As Xml.XmlDocument
        Dim esq_tablas As Collection

        Dim tabla As String = ""

        Try
            If obx_Conexion.State = ConnectionState.Open Then
                ' The restriction limits the schema rowset to TABLE_TYPE 'TABLE', which leaves out
                ' views and system tables; the view is later refiltered by name.
                DtbWork = obx_Conexion.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                DtvWork = New DataView(DtbWork)
                DtvWork.RowFilter = " TABLE_TYPE='TABLE'"
                DstWork = New DataSet
                Dim Obj_WsMxBiox As New MxWs_Sincronizacion.wsMxBiox_40
                If urlBaseMxBiox.Trim <> "" Then
                    Obj_WsMxBiox.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
                End If
                Dim Dta_SalidaCliente As Byte()
                ' Passes empty strings where the other requests pass the table name, usuario,
                ' clave, client id and file name.
                Dta_SalidaCliente = (Obj_WsMxBiox.MxBioSign_SalidaCliente(MxSincronizacion.MxWs_Sincronizacion.Operaciones.Inicio, "", AuxFechaHoraStr, "", "", "", Id_Punto, Clave_Punto, ""))
                DstWork = MxStdBioSign.MxCL_Compresion.DecompressDataSet(Dta_SalidaCliente)
                Obj_WsMxBiox.Dispose()
                Obj_WsMxBiox = Nothing
                If Not IsNothing(DstWork) Then
                    esq_tablas = New Collection
                    'primer indice para identificar la llave maestra
                    XmlWork = New Xml.XmlDocument
                    ' The DataSet is turned into XML so the table list can be read with XPath,
                    ' taking each name from the NAME attribute.
                    XmlWork.LoadXml(DstWork.GetXml)
                    NdeWork = XmlWork.SelectNodes("//TABLAS/TABLA")
                    For Each NodeWork In NdeWork
                        ' Replacing RowFilter on each pass makes DtvWork.Count the number of local
                        ' tables with exactly this name, so names with no local table are dropped.
                        DtvWork.RowFilter = " TABLE_NAME='" & NodeWork.SelectSingleNode("@NAME").Value & "'"
                        If DtvWork.Count > 0 Then
                            esq_tablas.Add(NodeWork.SelectSingleNode("@NAME").Value, NodeWork.SelectSingleNode("@NAME").Value, , )
                        End If
                    Next
                    DtvWork.Dispose()
                    DtbWork.Dispose()
                    DtvWork = Nothing
                    DtbWork = Nothing
                    bSincronizacion = True
                Else
                    bSincronizacion = False
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return esq_tablas
    End Function

    ''' <summary>
    ''' Returns the ARCHIVO_ENVIOS value of each row of the first table the Fragmentacion request
    ''' returns, in row order. A missing column, an empty DataSet or any other exception yields
    ''' Nothing, and so does a closed connection.
    ''' </summary>
    Function Descargar_Tabla(ByVal NombreTabla As String) As Collection
        Dim Ds As New DataSet
        Dim DtvWork As DataView
        Dim DsWork As DataSet
        Dim DtbWork As DataTable
        Dim Archivos As Collection
        Try
            If obx_Conexion.State = ConnectionState.Open Then
                Dim Obj_WsMxBiox As New MxWs_Sincronizacion.wsMxBiox_40
                If urlBaseMxBiox.Trim <> "" Then
                    Obj_WsMxBiox.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
                End If
                Dim Dta_Fragmento As Byte()
                Dta_Fragmento = (Obj_WsMxBiox.MxBioSign_SalidaCliente(MxSincronizacion.MxWs_Sincronizacion.Operaciones.Fragmentacion, NombreTabla, AuxFechaHoraStr, usuario, clave, Id_Cliente, Id_Punto, Clave_Punto, ""))
                DsWork = (MxStdBioSign.MxCL_Compresion.DecompressDataSet(Dta_Fragmento))
                Obj_WsMxBiox.Dispose()
                Obj_WsMxBiox = Nothing

                Archivos = New Collection
                Dim drw_archivos As DataRow
                For Each drw_archivos In DsWork.Tables(0).Rows
                    Archivos.Add(drw_archivos("ARCHIVO_ENVIOS"))
                Next
                DsWork.Dispose()
                DsWork = Nothing
            End If
        Catch ex As Exception
            Archivos = Nothing
        End Try
        Return Archivos
    End Function

    ''' <summary>
    ''' Fetches the rows for one table and file (Consulta), loads the whole local table inside the
    ''' caller's transaction, merges the rows and writes the changes back. Returns True only when
    ''' every step finishes; on error it returns False and leaves the rollback of objTrans to the
    ''' caller.
    ''' </summary>
    Public Function SincronizarArchivoTabla(ByVal Nombre_Tabla As String, ByVal Nombre_Archivo As String, ByRef objTrans As OleDbTransaction) As Boolean
        Dim DsWork As System.Data.DataSet
        Dim DtWork As DataTable
        Dim DbfWork As OleDbCommandBuilder
        Dim DaWork As OleDbDataAdapter
        Dim Sql As String = ""
        Dim Ds As New DataSet
        Dim DataDownLoaded As DataSet

        SincronizarArchivoTabla = False
        Try
            If obx_Conexion.State = ConnectionState.Open Then
                Dim Obj_WsMxBiox As New MxWs_Sincronizacion.wsMxBiox_40
                If urlBaseMxBiox.Trim <> "" Then
                    Obj_WsMxBiox.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
                End If
                DataDownLoaded = (MxStdBioSign.MxCL_Compresion.DecompressDataSet(Obj_WsMxBiox.MxBioSign_SalidaCliente(MxSincronizacion.MxWs_Sincronizacion.Operaciones.Consulta, Nombre_Tabla, Nothing, Nothing, Nothing, Id_Cliente, Id_Punto, Clave_Punto, Nombre_Archivo)))

                Sql = "SELECT * FROM " & Nombre_Tabla.ToUpper()
                DaWork = New OleDbDataAdapter(Sql, obx_Conexion)
                ' OleDb rejects commands that run without the transaction pending on their
                ' connection, so the select must carry objTrans.
                DaWork.SelectCommand.Transaction = objTrans
                ' AddWithKey loads the primary key, which Download_DataSet matches on and which
                ' OleDbCommandBuilder needs to generate the UPDATE command.
                DaWork.MissingSchemaAction = MissingSchemaAction.AddWithKey
                DaWork.Fill(Ds, Nombre_Tabla)
                DbfWork = New OleDbCommandBuilder(DaWork)
                Download_DataSet(DataDownLoaded, Ds, Nombre_Tabla, obx_Conexion)
                ' Writes only rows the merge added or changed; local rows that are absent from the
                ' download are never deleted.
                DaWork.Update(Ds, Nombre_Tabla)
                SincronizarArchivoTabla = True
            End If
        Catch ex As Exception
            SincronizarArchivoTabla = False
        End Try
    End Function

    ''' <summary>
    ''' Upserts each row of the first table of objDsExterno into the first table of objDsLocal,
    ''' matching on the local primary key. Only the in-memory rows change here, and only columns
    ''' that both tables share are copied.
    ''' </summary>
    Private Sub Download_DataSet(ByRef objDsExterno As DataSet, ByRef objDsLocal As DataSet, ByVal Tabla As String, ByVal objConeccion As OleDbConnection)
        'SubProcedimiento para actualizar la tabla de datos
        Dim i As Long = 0
        Dim preserva As Long = 0
        Dim max_regs As Long
        Dim DtcWork As DataColumn
        Dim DrwWork As DataRow
        Dim DtbWork As DataTable
        Dim col_pk_ As DataColumn()
        Dim rows_ As DataRow()
        Dim DtrWork As DataRow
        Dim SelWork As String = ""
        If objConeccion.State = ConnectionState.Open Then
            col_pk_ = objDsLocal.Tables(0).PrimaryKey
            For Each DrwWork In objDsExterno.Tables(0).Rows
                'Ciclo para cada registro del listado de sus tablas sincronizables en la movil()
                SelWork = ""
                ' Builds a Select filter from the key columns: keys ID and COD with values 5 and
                ' "A" give "ID = 5 AND COD = 'A' AND ".
                For Each DtcWork In col_pk_
                    SelWork = SelWork & DtcWork.ColumnName & " = " & Valor_Filtro(DrwWork.Item(DtcWork.ColumnName)) & " AND "
                Next
                If SelWork.Length > 0 Then
                    ' Cutting four characters removes the final "AND " and leaves a trailing
                    ' space, which the filter parser ignores.
                    SelWork = Left(SelWork, SelWork.Length - 4)
                    rows_ = objDsLocal.Tables(0).Select(SelWork)
                Else
                    ' With no primary key there is nothing to match on, so every incoming row is
                    ' appended as new.
                    rows_ = New DataRow() {}
                End If
                If rows_.Length = 0 Then
                    'No se encontro el registro entonces se agrega
                    DtrWork = objDsLocal.Tables(0).NewRow()
                    For Each DtcWork In objDsExterno.Tables(0).Columns
                        If objDsLocal.Tables(0).Columns.Contains(DtcWork.ColumnName) Then
                            DtrWork.Item(DtcWork.ColumnName) = DrwWork.Item(DtcWork.ColumnName)
                        End If
                    Next
                    objDsLocal.Tables(0).Rows.Add(DtrWork)
                Else
                    'Se encontro el registro entonces se actualiza
                    For Each DtcWork In objDsExterno.Tables(0).Columns
                        If objDsLocal.Tables(0).Columns.Contains(DtcWork.ColumnName) Then
                            ' Only the first match is overwritten, and the primary key constraint
                            ' allows at most one.
                            rows_(0).Item(DtcWork.ColumnName) = DrwWork.Item(DtcWork.ColumnName)
                        End If
                    Next
                End If
                rows_ = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' Formats a key value as a Select literal. Strings, chars and Guids are quoted with inner
    ''' quotes doubled, so it's becomes 'it''s'. Dates go between # marks as MM/dd/yyyy HH:mm:ss.
    ''' Anything else uses the invariant culture, so 12.5 stays 12.5 even under a comma-decimal
    ''' culture.
    ''' </summary>
    Private Function Valor_Filtro(ByVal Valor As Object) As String
        If TypeOf Valor Is String OrElse TypeOf Valor Is Char OrElse TypeOf Valor Is Guid Then
            Return "'" & Convert.ToString(Valor).Replace("'", "''") & "'"
        End If
        If TypeOf Valor Is Date Then
            Return "#" & CDate(Valor).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
        End If
        Return Convert.ToString(Valor, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the client's MX66_PROCESOS rows with key schema, or Nothing if the query fails;
    ''' OleDb binds the value to the single ? by position.
    ''' </summary>
    Public Function Traer_Proceso(ByVal Id_Cliente As Long) As DataTable
        Dim Da As OleDbDataAdapter
        Dim Ds As DataTable = New DataTable
        Dim Sql As String
        Sql = "SELECT * FROM MX66_PROCESOS  WHERE MX66_IDCLIENTE=? "
        Try
            Da = New OleDbDataAdapter(Sql, obx_Conexion)
            Da.MissingSchemaAction = MissingSchemaAction.AddWithKey
            Da.SelectCommand.Parameters.Add("MX66_IDCLIENTE", Id_Cliente)
            Da.Fill(Ds)
            Da = Nothing
        Catch ex As Exception
            Ds = Nothing
        End Try
        Return Ds
    End Function

    ''' <summary>
    ''' Upserts the client's MX66_PROCESOS row. When a row exists, each argument left at its default
    ''' keeps the value stored in the first row read. Otherwise a new row is inserted with NULL for
    ''' the omitted dates. Each write runs in its own transaction and returns True; an error rolls
    ''' back and returns False.
    ''' </summary>
    Public Function Registrar_Proceso(ByVal Id_Cliente As Long, Optional ByVal FechaIniBajada As Object = Nothing, Optional ByVal FechaFinBajada As Object = Nothing, Optional ByVal FechaIniSubida As Object = Nothing, Optional ByVal FechaFinSubida As Object = Nothing, Optional ByVal Tipo_Proceso As String = "") As Boolean
        Registrar_Proceso = True
        Dim x As OleDbCommand
        Dim DsExis As New DataTable
        Dim sql As String
        Dim Transaccion As OleDbTransaction
        Try
            DsExis = Traer_Proceso(Id_Cliente)
            If DsExis.Rows.Count > 0 Then
                ' A stored DBNull becomes Nothing, so the parameter checks below write DBNull
                ' again.
                FechaIniBajada = IIf(FechaIniBajada <> Nothing, FechaIniBajada, IIf(DBNull.Value Is DsExis.Rows(0)("MX66_FECINIBAJADA"), Nothing, DsExis.Rows(0)("MX66_FECINIBAJADA")))
                FechaFinBajada = IIf(FechaFinBajada <> Nothing, FechaFinBajada, IIf(DBNull.Value Is DsExis.Rows(0)("MX66_FECFINBAJADA"), Nothing, DsExis.Rows(0)("MX66_FECFINBAJADA")))
                FechaIniSubida = IIf(FechaIniSubida <> Nothing, FechaIniSubida, IIf(DBNull.Value Is DsExis.Rows(0)("MX66_FECINISUBIDA"), Nothing, DsExis.Rows(0)("MX66_FECINISUBIDA")))
                FechaFinSubida = IIf(FechaFinSubida <> Nothing, FechaFinSubida, IIf(DBNull.Value Is DsExis.Rows(0)("MX66_FECFINSUBIDA"), Nothing, DsExis.Rows(0)("MX66_FECFINSUBIDA")))
                ' Reads the table a second time to get the stored process type when none was
                ' passed.
                Tipo_Proceso = IIf(Tipo_Proceso <> "", Tipo_Proceso, Traer_Proceso(Id_Cliente).Rows(0)("MX66_PROCESO"))
                sql = "UPDATE MX66_PROCESOS  SET MX66_FECINIBAJADA=?, " & _
                            " MX66_FECFINBAJADA=?, " & _
                            "MX66_FECINISUBIDA=?, " & _
                            "MX66_FECFINSUBIDA=?, " & _
                            "MX66_PROCESO=? " & _
                            " WHERE MX66_IDCLIENTE=? "

                ' OleDb binds ? markers by position, not by name, so the Add calls must follow the
                ' column order of the SQL; the client id goes last here because the WHERE clause
                ' comes last.
                Transaccion = obx_Conexion.BeginTransaction()
                x = New OleDbCommand(sql, obx_Conexion, Transaccion)
                If FechaIniBajada <> Nothing Then
                    x.Parameters.Add("MX66_FECINIBAJADA", FechaIniBajada).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECINIBAJADA", DBNull.Value)
                End If
                If FechaFinBajada <> Nothing Then
                    x.Parameters.Add("MX66_FECFINBAJADA", FechaFinBajada).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECFINBAJADA", DBNull.Value)
                End If
                If FechaIniSubida <> Nothing Then
                    x.Parameters.Add("MX66_FECINISUBIDA", FechaIniSubida).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECINISUBIDA", DBNull.Value)
                End If
                If FechaFinSubida <> Nothing Then
                    x.Parameters.Add("MX66_FECFINSUBIDA", FechaFinSubida).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECFINSUBIDA", DBNull.Value)
                End If
                x.Parameters.Add("MX66_PROCESO", Tipo_Proceso)
                x.Parameters.Add("MX66_IDCLIENTE", Id_Cliente)
                x.ExecuteNonQuery()
                Transaccion.Commit()
            Else
                sql = " INSERT INTO MX66_PROCESOS  " & _
                       "(MX66_IDCLIENTE,MX66_FECINIBAJADA,MX66_FECFINBAJADA, " & _
                       " MX66_FECINISUBIDA,MX66_FECFINSUBIDA,MX66_PROCESO) VALUES " & _
                       " (?,?,?,?,?,?)"

                Transaccion = obx_Conexion.BeginTransaction()
                x = New OleDbCommand(sql, obx_Conexion, Transaccion)
                ' The client id is added first to match the first column in the INSERT list.
                x.Parameters.Add("MX66_IDCLIENTE", Id_Cliente)
                If FechaIniBajada <> Nothing Then
                    x.Parameters.Add("MX66_FECINIBAJADA", FechaIniBajada).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECINIBAJADA", DBNull.Value)
                End If
                If FechaFinBajada <> Nothing Then
                    x.Parameters.Add("MX66_FECFINBAJADA", FechaFinBajada).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECFINBAJADA", DBNull.Value)
                End If
                If FechaIniSubida <> Nothing Then
                    x.Parameters.Add("MX66_FECFINISUBIDA", FechaIniSubida).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECFINISUBIDA", DBNull.Value)
                End If
                If FechaFinSubida <> Nothing Then
                    x.Parameters.Add("MX66_FECFINSUBIDA", FechaFinSubida).OleDbType = OleDbType.Date
                Else
                    x.Parameters.Add("MX66_FECFINSUBIDA", DBNull.Value)
                End If
                x.Parameters.Add("MX66_PROCESO", Tipo_Proceso)
                x.ExecuteNonQuery()
                Transaccion.Commit()
            End If
        Catch ex As Exception
            ' Transaccion stays Nothing when the error comes before BeginTransaction, for example
            ' when Traer_Proceso returned Nothing, and then no rollback runs.
            If Transaccion IsNot Nothing Then
                Transaccion.Rollback()
            End If
            Registrar_Proceso = False
        End Try
    End Function


    ''' <summary>
    ''' Chooses what Truncate_Tabla empties: the service-listed tables that exist locally, every
    ''' local user table, or one named table.
    ''' </summary>
    Enum Tipo_Tablas
        Transaccionales = 0
        Todas = 1
        Individual = 2
    End Enum
    ''' <summary>
    ''' Deletes every row of the chosen tables in one transaction and commits only after all the
    ''' DELETEs succeed; any error rolls back all the deletions and returns False. Transaccionales
    ''' also needs the service to answer, through TablasSincronizacion.
    ''' </summary>
    Public Function Truncate_Tabla(Optional ByVal tipo As Tipo_Tablas = Tipo_Tablas.Transaccionales, Optional ByVal Nombre_Tabla As String = "")
        Dim Transaccion As OleDbTransaction
        Dim Dt As DataTable
        Dim Dv As DataView
        Dim i As Long
        Dim n As OleDbCommand
        Dim tablas As Collection
        Dim tabla As String
        Dim Instruccion As String = " "
        Dt = New DataTable
        i = 0
        Try
            If obx_Conexion.State = ConnectionState.Open Then
                Transaccion = obx_Conexion.BeginTransaction()
                Select Case tipo
                    Case Tipo_Tablas.Transaccionales
                        ' If TablasSincronizacion returns Nothing, the For Each throws, and the
                        ' catch rolls the transaction back.
                        tablas = TablasSincronizacion()
                        For Each tabla In tablas
                            Instruccion = "Delete From " & tabla
                            n = New OleDbCommand(Instruccion, obx_Conexion, Transaccion)
                            n.ExecuteNonQuery()
                            n.Dispose()
                            n = Nothing
                        Next
                        tablas = Nothing
                        Transaccion.Commit()
                    Case Tipo_Tablas.Individual
                        If Nombre_Tabla.Trim <> "" Then
                            Instruccion = "Delete From " & Nombre_Tabla
                            n = New OleDbCommand(Instruccion, obx_Conexion, Transaccion)
                            n.ExecuteNonQuery()
                            Transaccion.Commit()
                        End If
                    Case Tipo_Tablas.Todas
                        Dt = obx_Conexion.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                        Dv = New DataView(Dt)
                        Dv.RowFilter = " TABLE_TYPE='TABLE'"
                        For i = 0 To Dv.Count - 1
                            Instruccion = "Delete From " & Dv(i).Row.Item("TABLE_NAME")
                            n = New OleDbCommand(Instruccion, obx_Conexion, Transaccion)
                            n.ExecuteNonQuery()
                        Next
                        Dt.Dispose()
                        Dv.Dispose()
                        Dt = Nothing
                        Dv = Nothing
                        Transaccion.Commit()
                End Select
                Truncate_Tabla = True
            End If
        Catch ex As Exception
            If Transaccion IsNot Nothing Then
                Transaccion.Rollback()
            End If
            Truncate_Tabla = False
        End Try
    End Function

End Class
