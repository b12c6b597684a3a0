Imports System.Data.OleDb
Imports MxStdBioSign
Imports System.Xml
Imports System.io

''' <summary>
''' Downloads table data from the wsMxBiox web service and merges it into the local OLE DB database,
''' and records process dates in MX66_PROCESOS. The usual order is TablasSincronizacion to get the
''' table names, then DescargarTabla for each name to fill DsWork, then SincronizarTabla to merge
''' each downloaded table into the local table inside a transaction the caller owns.
''' </summary>
Public Class MxCl_SincBajada
    ''' <summary>
    ''' Shared by every method. The class never opens or closes it, and most methods quietly skip
    ''' their work when its State is not Open.
    ''' </summary>
    Public Conexion As OleDbConnection
    Private objConf As MxStdBioSign.MxCL_ConfXML
    Public fecha_filtro As Date = Nothing

    ''' <summary>
    ''' Sent as the date/time argument of every Consulta call, so the caller must set it before
    ''' downloading.
    ''' </summary>
    Public AuxFechaHoraStr As String = ""
    ''' <summary>
    ''' Filled from objConf.IDCliente in the constructor and sent with each Consulta call.
    ''' </summary>
    Private id_cliente As String = ""
    Private usuario As String = ""
    Private clave As String = ""
    ''' <summary>
    ''' idPuntoS and PassPuntoS are sent as the last two arguments of every MxBioSign_SalidaCliente
    ''' call, both Inicio and Consulta.
    ''' </summary>
    Public idPuntoS As String
    Public PassPuntoS As String

    ' proceso de sincronizacion webservice
    Private protocolWsMxBiox As String = "http://"
    ''' <summary>
    ''' Appended after protocolWsMxBiox and urlBaseMxBiox to build the proxy Url, so urlBaseMxBiox
    ''' must hold only the host part, with no scheme and no path.
    ''' </summary>
    Private urlWsMxBiox As String = _
    "/webservice/wsMxBiox_30.asmx"
    ''' <summary>
    ''' When this is blank or only whitespace, each proxy keeps its own default Url and nothing is
    ''' built.
    ''' </summary>
    Public urlBaseMxBiox As String = ""

    Public RutaLog As String
    ''' <summary>
    ''' Set to True only after TablasSincronizacion has read the table list. Nothing in this class
    ''' resets it.
    ''' </summary>
    Public bSincronizacion As Boolean = False
    ''' <summary>
    ''' Holds the downloaded tables, one per table name. DescargarTabla fills it, SincronizarTabla
    ''' reads it, and DataSetTrabajo exposes it.
    ''' </summary>
    Private DsWork As DataSet

    ''' <summary>
    ''' Stores the connection and configuration, takes the client id from the configuration and
    ''' starts with an empty DsWork.
    ''' </summary>
    Public Sub New(ByRef objConeccion As OleDbConnection, ByVal oConfXml As MxStdBioSign.MxCL_ConfXML, ByVal sPassword As String, ByVal IdPunto As String, ByVal PassPunto As String)
        Conexion = objConeccion
        objConf = oConfXml
        id_cliente = objConf.IDCliente
        DsWork = New DataSet

        idPuntoS = IdPunto
        PassPuntoS = PassPunto
    End Sub

    ''' <summary>
    ''' Asks the service (Inicio) which tables take part in synchronization and keeps only the names
    ''' that also exist as user tables in the local database. Returns Nothing when the connection is
    ''' not open. Names are used as Collection keys, so a name repeated by the service makes Add
    ''' throw, and the exception is rethrown to the caller.
    ''' </summary>
    Public Function TablasSincronizacion() As Collection
        Dim OleDbSchemaTable As New DataTable
        Dim DvSchemaTable As DataView
        Dim CollectionTablas As Collection
        Dim Ds_Result As DataSet
        Dim STR_SQL As String = ""
        Try
            If Conexion.State = ConnectionState.Open Then

                ' The fourth restriction, TABLE_TYPE = "TABLE", limits the schema rows to user
                ' tables, which leaves out views and system tables.
                OleDbSchemaTable = Conexion.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                DvSchemaTable = New DataView(OleDbSchemaTable)
                'recupera solo las tablas que se encuentran en la macro	
                DvSchemaTable.RowFilter = " TABLE_TYPE='TABLE'"

                Ds_Result = New DataSet
                Dim ows_MxBiox_40 As New wsMxBiox.wsMxBiox_30
                If Me.urlBaseMxBiox.Trim <> "" Then
                    ows_MxBiox_40.Url = Me.protocolWsMxBiox + Me.urlBaseMxBiox + Me.urlWsMxBiox
                End If
                ' The Inicio call sends only the point credentials. The compressed response is
                ' unpacked into a DataSet before it is read.
                Ds_Result = MxStdBioSign.MxCL_Compresion.DecompressDataSet(ows_MxBiox_40.MxBioSign_SalidaCliente(wsMxBiox.Operaciones.Inicio, "", Nothing, "", "", "", Me.idPuntoS, Me.PassPuntoS))
                ows_MxBiox_40.Dispose()
                ows_MxBiox_40 = Nothing

                CollectionTablas = New Collection
                Dim Doc_Tablas As New XmlDocument
                Dim refTABLA As XmlNodeList
                Dim reftabla_nodo As XmlNode
                ' The DataSet is turned into XML so it can be searched with XPath. Each TABLA node
                ' under TABLAS must carry a NAME attribute, otherwise .Value fails on Nothing.
                Doc_Tablas.LoadXml(Ds_Result.GetXml)
                refTABLA = Doc_Tablas.SelectNodes("//TABLAS/TABLA")

                For Each reftabla_nodo In refTABLA
                    ' The filter is replaced on every pass, so Count shows whether this one name
                    ' exists locally. Names that are not in the local schema are dropped without
                    ' any error.
                    DvSchemaTable.RowFilter = " TABLE_NAME='" & reftabla_nodo.SelectSingleNode("@NAME").Value & "'"
                    If DvSchemaTable.Count > 0 Then
                        ' The table name is used both as the item and as its key.
                        CollectionTablas.Add(reftabla_nodo.SelectSingleNode("@NAME").Value, reftabla_nodo.SelectSingleNode("@NAME").Value)
                    End If
                Next

                DvSchemaTable.Dispose()
                OleDbSchemaTable.Dispose()
                DvSchemaTable = Nothing
                OleDbSchemaTable = Nothing
                Me.bSincronizacion = True
            End If
        Catch ex As Exception
            ' Rethrows to the caller, so a service or schema failure reaches the caller as an
            ' exception.
            Throw (ex)
        End Try

        Return CollectionTablas
    End Function

    ' funcion para descargr las tablas de sincronizacion o individual
    'se permite solo descargar tablas que se recuperan de la macro
    Public Function Descargar_Tabla(ByVal NombreTabla As String) As DataTable
        ' Descargar_Tabla runs a Consulta call for one table and returns a copy of the first table
        ' in the response. It returns Nothing when the connection is closed or the response has no
        ' tables or no rows. Exceptions go to the caller, and DsWork is never touched.
        Dim Dt_Resultado As DataTable
        Dim Ds_Result As DataSet
        Dim Oledt_Datos As OleDbDataAdapter
        Dim OleCom As OleDbCommandBuilder
        Dim objTrans As OleDbTransaction
        Dim STR_SQL As String = ""


        Oledt_Datos = Nothing
        Ds_Result = New DataSet
        Try
            If Conexion.State = ConnectionState.Open Then
                Dim ows_MxBiox_40 As New wsMxBiox.wsMxBiox_30
                If Me.urlBaseMxBiox.Trim <> "" Then
                    ows_MxBiox_40.Url = Me.protocolWsMxBiox + Me.urlBaseMxBiox + Me.urlWsMxBiox
                End If
                ' Consulta arguments, in order: table name, AuxFechaHoraStr, usuario, clave,
                ' id_cliente, then the point credentials.
                Ds_Result = MxStdBioSign.MxCL_Compresion.DecompressDataSet(ows_MxBiox_40.MxBioSign_SalidaCliente(wsMxBiox.Operaciones.Consulta, NombreTabla, Me.AuxFechaHoraStr, Me.usuario, Me.clave, Me.id_cliente, Me.idPuntoS, Me.PassPuntoS))
                ows_MxBiox_40.Dispose()
                ows_MxBiox_40 = Nothing
                If Ds_Result.Tables.Count > 0 Then
                    If Ds_Result.Tables(0).Rows.Count > 0 Then
                        Dt_Resultado = New DataTable(Ds_Result.Tables(0).TableName)
                        ' Copy gives an independent table with the same name and no tie to
                        ' Ds_Result, so the table created on the line above is simply replaced.
                        Dt_Resultado = Ds_Result.Tables(0).Copy
                    End If
                End If
                Ds_Result = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
        Return Dt_Resultado
    End Function

    ''' <summary>
    ''' DescargarTabla makes the same download as Descargar_Tabla but stores the result in DsWork
    ''' for SincronizarTabla. It returns False on any exception. It returns True in every other
    ''' case, including a closed connection or an empty response.
    ''' </summary>
    Public Function DescargarTabla(ByVal NombreTabla As String) As Boolean
        Dim Bln_Resultado As Boolean = True
        Dim Ds_Result As DataSet
        Dim Oledt_Datos As OleDbDataAdapter
        Dim OleCom As OleDbCommandBuilder
        Dim objTrans As OleDbTransaction
        Dim STR_SQL As String = ""
        Dim byte_download() As Byte


        Oledt_Datos = Nothing
        Ds_Result = New DataSet
        Try
            If Conexion.State = ConnectionState.Open Then
                Dim ows_MxBiox_40 As New wsMxBiox.wsMxBiox_30
                If Me.urlBaseMxBiox.Trim <> "" Then
                    ows_MxBiox_40.Url = Me.protocolWsMxBiox + Me.urlBaseMxBiox + Me.urlWsMxBiox
                End If

                ' The raw bytes are kept so the decompressor can be chosen by table name.
                byte_download = ows_MxBiox_40.MxBioSign_SalidaCliente(wsMxBiox.Operaciones.Consulta, NombreTabla, Me.AuxFechaHoraStr, Me.usuario, Me.clave, Me.id_cliente, Me.idPuntoS, Me.PassPuntoS)

                ' The comparison ignores case because of ToUpper. For example, "mx03_huella" also
                ' uses DecompressDataSetSinFecha, and every other name uses DecompressDataSet.
                Select Case NombreTabla.ToUpper

                    Case "MX03_HUELLA"
                        Ds_Result = MxStdBioSign.MxCL_Compresion.DecompressDataSetSinFecha(byte_download)
                    Case Else
                        Ds_Result = MxStdBioSign.MxCL_Compresion.DecompressDataSet(byte_download)
                End Select

                byte_download = Nothing

                ows_MxBiox_40.Dispose()
                ows_MxBiox_40 = Nothing
                ' When the response has no rows, DsWork is left unchanged, so any table of that
                ' name from an earlier download stays and will still be synchronized.
                If Ds_Result.Tables.Count > 0 Then
                    If Ds_Result.Tables(0).Rows.Count > 0 Then
                        Dim Dt_Resultado As DataTable
                        Dt_Resultado = New DataTable(Ds_Result.Tables(0).TableName)
                        Dt_Resultado = Ds_Result.Tables(0).Copy
                        ' The old table is removed first because DataTableCollection.Add throws on
                        ' a duplicate name. After a repeated download, only the latest data is
                        ' kept.
                        If DsWork.Tables.Contains(Dt_Resultado.TableName) Then
                            DsWork.Tables.Remove(Dt_Resultado.TableName)
                        End If
                        DsWork.Tables.Add(Dt_Resultado)
                        Dt_Resultado.Dispose()
                        Dt_Resultado = Nothing
                    End If
                End If
                Ds_Result = Nothing
            End If
        Catch ex As Exception
            Bln_Resultado = False
        End Try
        Return Bln_Resultado

    End Function

    ''' <summary>
    ''' Merges the DsWork copy of NombreTabla into the local table inside the caller's transaction.
    ''' It returns True and does nothing if the table was never downloaded or the connection is
    ''' closed. On any exception it returns False without rolling back, because committing or
    ''' rolling back objTrans is left to the caller.
    ''' </summary>
    Public Function SincronizarTabla(ByVal NombreTabla As String, ByRef objTrans As OleDbTransaction) As Boolean
        Dim Ds_Destino As DataSet
        Dim Ds_Result As DataSet
        Dim Oledt_Datos As OleDbDataAdapter
        Dim OleCom As OleDbCommandBuilder

        Dim STR_SQL As String = ""

        Ds_Destino = New DataSet 'Dataset default de sql
        Dim bln_result As Boolean = True
        If Conexion.State = ConnectionState.Open Then

            Try
                If Me.DsWork.Tables.IndexOf(NombreTabla) > -1 Then
                    Dim dt_table As DataTable
                    dt_table = New DataTable(NombreTabla)
                    ' A copy is needed because a DataTable can belong to only one DataSet, and the
                    ' original stays in DsWork.
                    dt_table = Me.DsWork.Tables(Me.DsWork.Tables.IndexOf(NombreTabla)).Copy
                    Ds_Result = New DataSet(UCase(NombreTabla))
                    Ds_Result.Tables.Add(dt_table)
                    dt_table.Dispose()
                    dt_table = Nothing

                    ' The whole local table is loaded so that Download_DataSet can search every
                    ' row in memory.
                    STR_SQL = "select * from " & NombreTabla
                    Oledt_Datos = New OleDbDataAdapter(STR_SQL, Conexion)
                    ' AddWithKey brings in the primary key, so the command builder can generate
                    ' UPDATE statements that use it in their WHERE clause.
                    Oledt_Datos.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    ' The select runs inside the caller's transaction. OleDb refuses commands on a
                    ' connection that has a pending transaction unless they are enlisted in it.
                    Oledt_Datos.SelectCommand.Transaction = objTrans
                    Oledt_Datos.Fill(Ds_Destino, NombreTabla)

                    ' The builder must exist before Update so it can generate the INSERT and
                    ' UPDATE commands from the select.
                    OleCom = New OleDbCommandBuilder(Oledt_Datos)
                    ' Changes only the in-memory rows. Update then writes added rows as INSERTs
                    ' and changed rows as UPDATEs.
                    Download_DataSet(Ds_Result, Ds_Destino, NombreTabla, Conexion)

                    Oledt_Datos.Update(Ds_Destino, NombreTabla)
                End If

            Catch ex As Exception
                bln_result = False
            End Try
        End If
        Return bln_result
    End Function

    ''' <summary>
    ''' Upserts the rows of the origin's first table into the destination's first table by the
    ''' origin's primary key. A matched row has every shared column overwritten, and an unmatched
    ''' row is added. Columns found only in the destination keep their defaults, and columns found
    ''' only in the origin are ignored. The method does nothing when the connection is not open.
    ''' </summary>
    Private Sub Download_DataSet(ByRef objDsOrigen As DataSet, ByRef objDsDestino As DataSet, ByVal Tabla As String, ByVal objConeccion As OleDbConnection)
        Dim i As Long = 0, j As Long = 0, y As Long = 0, dr As Integer = 0, tmp_dr As Integer = 0
        Dim k As Long = 0, h As Long = 0, ind As Long = 0, cuantas As Long = 0, IndexField As Long = 0
        Dim IndexRow As Long = 0
        Dim objCol As DataColumn
        Dim objRow As DataRow
        Dim dtTable As DataTable
        Dim index As Integer
        'Status de conexion
        If objConeccion.State = ConnectionState.Open Then
            Dim KeysFloat As DataColumn()
            Dim objRowInsert As DataRow
            Dim rowA() As DataRow
            Dim str_busqueda As String = ""
            Dim str_name_col As String = ""

            'si tiene primarykey lo utiliza para buscarlo en la tabla a localizar
            'de ser verdadero que exista entonces actualiza sus datos
            'en caso contrario inserta
            KeysFloat = objDsOrigen.Tables(0).PrimaryKey
            For Each objRow In objDsOrigen.Tables(0).Rows
                str_busqueda = ""
                'copia el valor de las primarykey para poder buscar el registro
                For Each objCol In KeysFloat
                    If objCol.DataType Is GetType(String) Then
                        ' String keys are quoted, with inner quotes doubled. For example, value
                        ' ab'c gives "COD = 'ab''c' AND". Other types are written as plain text.
                        str_busqueda = str_busqueda & objCol.ColumnName & " = '" & Replace(CStr(objRow(objCol.ColumnName)), "'", "''") & "' AND"
                    Else
                        ' A DBNull key value becomes empty text here, which gives an incomplete
                        ' filter, and Select then throws.
                        str_busqueda = str_busqueda & objCol.ColumnName & " = " & objRow(objCol.ColumnName) & " AND"
                    End If
                Next
                If str_busqueda <> "" Then
                    'quita el ultimo and del query
                    str_busqueda = Left(str_busqueda, str_busqueda.Length - 3)
                    rowA = objDsDestino.Tables(0).Select(str_busqueda)
                Else
                    rowA = New DataRow() {}
                End If

                ' If more than one destination row matches, only the first one is updated.
                If rowA.Length = 0 Then 'Si no se ha encontrado creamos un nueva registro

                    objRowInsert = objDsDestino.Tables(0).NewRow()

                    For Each objCol In objDsDestino.Tables(0).Columns

                        If objDsOrigen.Tables(0).Columns.Contains(objCol.ColumnName) Then
                            ' The new row takes only the columns both tables share. Its other
                            ' columns keep their defaults, and the row must still satisfy the
                            ' destination's constraints when it is added.
                            objRowInsert(objCol.ColumnName) = objRow(objCol.ColumnName)
                        End If
                    Next

                    objDsDestino.Tables(0).Rows.Add(objRowInsert)
                Else 'Ya Existe el row en la tabla destino, lo actualizamos con los datos descargados.

                    For Each objCol In objDsDestino.Tables(0).Columns

                        If objDsOrigen.Tables(0).Columns.Contains(objCol.ColumnName) Then
                            rowA(0).Item(objCol.ColumnName) = objRow(objCol.ColumnName)
                        End If
                    Next
                End If
                rowA = Nothing
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the DsWork instance itself, typed as Object, so any change a caller makes is seen by
    ''' SincronizarTabla.
    ''' </summary>
    Public ReadOnly Property DataSetTrabajo() As Object
        Get
            Return DsWork
        End Get
    End Property

    ''' <summary>
    ''' Reads all MX66_PROCESOS rows for the client, with the id passed as a positional parameter.
    ''' It does not check the connection state, and it rethrows failures. It returns an empty table
    ''' when no row exists.
    ''' </summary>
    Public Function Traer_Proceso(ByVal Id_Cliente As Int64) As DataTable
        Dim Dt_Result As New DataTable
        Dim Oledt_Proceso As OleDbDataAdapter
        Dim Str_SQL As String = "SELECT * FROM MX66_PROCESOS " & _
                                " WHERE MX66_IDCLIENTE=? "
        Try
            Oledt_Proceso = New OleDbDataAdapter(Str_SQL, Conexion)
            Oledt_Proceso.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' OleDb binds "?" markers by position, so the parameter name only describes the value.
            Oledt_Proceso.SelectCommand.Parameters.Add("MX66_IDCLIENTE", Id_Cliente)
            Oledt_Proceso.Fill(Dt_Result)

            Oledt_Proceso = Nothing


        Catch ex As Exception
            Throw
        End Try
        Return Dt_Result
    End Function

    ''' <summary>
    ''' Writes the process row for a client. An existing row is UPDATEd, and any argument left out
    ''' falls back to the stored value. A new row is INSERTed, with DBNull for any date left out.
    ''' The write runs in its own transaction on Conexion, so it fails if another transaction is
    ''' pending. Any failure rolls back and returns False.
    ''' </summary>
    Public Function Registrar_Proceso(ByVal Id_Cliente As Int64, Optional ByVal FechaIniBajada As Object = Nothing, Optional ByVal FechaFinBajada As Object = Nothing, _
                                      Optional ByVal FechaIniSubida As Object = Nothing, Optional ByVal FechaFinSubida As Object = Nothing, _
                                      Optional ByVal Tipo_Proceso As String = "") As Boolean
        Dim Blnr_Resultado As Boolean = True
        Dim Str_SQL As String
        Dim Oledt_Proceso As OleDbCommand
        Dim Dt_Result As New DataTable
        Dim Trans As OleDbTransaction


        Try
            Dt_Result = Traer_Proceso(Id_Cliente)
            If ((Dt_Result.Rows.Count > 0)) Then
                ' IIf always evaluates both branches. A date left as Nothing takes the stored
                ' value, and a stored DBNull becomes Nothing. For example, passing only
                ' FechaFinBajada rewrites the other three dates with their current values.
                FechaIniBajada = IIf(FechaIniBajada <> Nothing, FechaIniBajada, IIf(DBNull.Value Is Dt_Result.Rows(0).Item("MX66_FECINIBAJADA"), Nothing, Dt_Result.Rows(0).Item("MX66_FECINIBAJADA")))
                FechaFinBajada = IIf(FechaFinBajada <> Nothing, FechaFinBajada, IIf(DBNull.Value Is Dt_Result.Rows(0).Item("MX66_FECFINBAJADA"), Nothing, Dt_Result.Rows(0).Item("MX66_FECFINBAJADA")))
                FechaIniSubida = IIf(FechaIniSubida <> Nothing, FechaIniSubida, IIf(DBNull.Value Is Dt_Result.Rows(0).Item("MX66_FECINISUBIDA"), Nothing, Dt_Result.Rows(0).Item("MX66_FECINISUBIDA")))
                FechaFinSubida = IIf(FechaFinSubida <> Nothing, FechaFinSubida, IIf(DBNull.Value Is Dt_Result.Rows(0).Item("MX66_FECFINSUBIDA"), Nothing, Dt_Result.Rows(0).Item("MX66_FECFINSUBIDA")))
                ' An empty Tipo_Proceso keeps the stored MX66_PROCESO, which is read through a
                ' second Traer_Proceso query.
                Tipo_Proceso = IIf(Tipo_Proceso <> "", Tipo_Proceso, Me.Traer_Proceso(Id_Cliente).Rows(0).Item("MX66_PROCESO"))
                Str_SQL = "UPDATE MX66_PROCESOS " & _
                         " SET MX66_FECINIBAJADA=?, " & _
                         " MX66_FECFINBAJADA=?, " & _
                         "MX66_FECINISUBIDA=?, " & _
                         "MX66_FECFINSUBIDA=?, " & _
                         "MX66_PROCESO=? " & _
                         " WHERE MX66_IDCLIENTE=? "
                Trans = Conexion.BeginTransaction
                ' The command must be given Trans, because OleDb rejects commands on a connection
                ' that has a pending transaction unless they are enlisted in it.
                Oledt_Proceso = New OleDbCommand(Str_SQL, Conexion, Trans)
                ' Parameters must be added in the order of the "?" markers: the four dates, then
                ' the process type, then the client id last for the WHERE clause.
                If FechaIniBajada <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECINIBAJADA", FechaIniBajada).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECINIBAJADA", DBNull.Value)
                End If
                If FechaFinBajada <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECFINBAJADA", FechaFinBajada).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECFINBAJADA", DBNull.Value)
                End If
                If FechaIniSubida <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECINISUBIDA", FechaIniSubida).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECINISUBIDA", DBNull.Value)
                End If
                If FechaFinSubida <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECFINSUBIDA", FechaFinSubida).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECFINSUBIDA", DBNull.Value)
                End If
                Oledt_Proceso.Parameters.Add("MX66_PROCESO", Tipo_Proceso)
                Oledt_Proceso.Parameters.Add("MX66_IDCLIENTE", Id_Cliente)
                Oledt_Proceso.ExecuteNonQuery()
                Trans.Commit()
            Else
                ' In the INSERT the client id comes first, then the four dates, then the process
                ' type. The parameters below follow that same order.
                Str_SQL = " INSERT INTO MX66_PROCESOS " & _
                " (MX66_IDCLIENTE,MX66_FECINIBAJADA,MX66_FECFINBAJADA, " & _
                " MX66_FECINISUBIDA,MX66_FECFINSUBIDA,MX66_PROCESO) VALUES " & _
                " (?,?,?,?,?,?)"
                Trans = Conexion.BeginTransaction
                Oledt_Proceso = New OleDbCommand(Str_SQL, Conexion, Trans)
                Oledt_Proceso.Parameters.Add("MX66_IDCLIENTE", Id_Cliente)
                If FechaIniBajada <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECINIBAJADA", FechaIniBajada).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECINIBAJADA", DBNull.Value)
                End If
                If FechaFinBajada <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECFINBAJADA", FechaFinBajada).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECFINBAJADA", DBNull.Value)
                End If
                If FechaIniSubida <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECFINISUBIDA", FechaIniSubida).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECFINISUBIDA", DBNull.Value)
                End If
                If FechaFinSubida <> Nothing Then
                    Oledt_Proceso.Parameters.Add("MX66_FECFINSUBIDA", FechaFinSubida).OleDbType = OleDbType.Date
                Else
                    Oledt_Proceso.Parameters.Add("MX66_FECFINSUBIDA", DBNull.Value)
                End If
                Oledt_Proceso.Parameters.Add("MX66_PROCESO", Tipo_Proceso)
                Oledt_Proceso.ExecuteNonQuery()
                Trans.Commit()
            End If
        Catch ex As Exception
            ' Trans is still Nothing when the failure happened before BeginTransaction, for
            ' example inside Traer_Proceso. In that case there is nothing to roll back.
            If Not Trans Is Nothing Then
                Trans.Rollback()
            End If
            Blnr_Resultado = False
        End Try
        Return Blnr_Resultado
    End Function

    ''' <summary>
    ''' Empties the tables chosen by tipo with DELETE FROM, all inside one transaction.
    ''' Transaccionales uses the synchronization list from the service, Individual uses
    ''' Nombre_Tabla, and Todas uses every local user table. Any failure rolls back every delete,
    ''' and the caller gets no error. A closed connection does nothing, and a blank Nombre_Tabla
    ''' commits an empty transaction.
    ''' </summary>
    Public Function Truncate_Tabla(Optional ByVal tipo As Tipo_Tablas = Tipo_Tablas.Transaccionales, Optional ByVal Nombre_Tabla As String = "")
        ' var local que almacena la sentencia Delete From de las tablas de sincronizacion
        Dim empty_table As String = " "
        Dim OleDbSchemaTable As New DataTable
        Dim DvSchemaTable As DataView
        Dim CollectionTablas As Collection
        Dim Truncate_Command As OleDbCommand
        Dim contador2 As Long = 0
        Dim Trans As OleDbTransaction
        Dim strTable As String
        Try
            If Conexion.State = ConnectionState.Open Then
                Trans = Conexion.BeginTransaction
                Select Case tipo
                    Case Tipo_Tablas.Transaccionales
                        ' Gets the list from the web service while the transaction is open. If
                        ' that call fails, the transaction is rolled back before any delete runs.
                        CollectionTablas = Me.TablasSincronizacion
                        For Each strTable In CollectionTablas
                            empty_table = "Delete From " & strTable
                            Truncate_Command = New OleDbCommand(empty_table, Conexion, Trans)
                            Truncate_Command.ExecuteNonQuery()
                            Truncate_Command.Dispose()
                            Truncate_Command = Nothing
                        Next
                        CollectionTablas = Nothing

                        Trans.Commit()


                    Case Tipo_Tablas.Individual
                        If Nombre_Tabla.Trim <> "" Then
                            empty_table = "Delete From " & Nombre_Tabla
                            Truncate_Command = New OleDbCommand(empty_table, Conexion, Trans)
                            Truncate_Command.ExecuteNonQuery()
                        End If
                        Trans.Commit()
                    Case Tipo_Tablas.Todas
                        OleDbSchemaTable = Conexion.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
                        DvSchemaTable = New DataView(OleDbSchemaTable)
                        'recupera solo las tablas de usuario
                        DvSchemaTable.RowFilter = " TABLE_TYPE='TABLE'"

                        ' Tables are emptied in schema rowset order. If a constraint rejects one
                        ' delete, all the earlier deletes are rolled back too.
                        For contador2 = 0 To DvSchemaTable.Count - 1
                            empty_table = "Delete From " & DvSchemaTable.Item(contador2).Row.Item("TABLE_NAME")
                            Truncate_Command = New OleDbCommand(empty_table, Conexion, Trans)
                            Truncate_Command.ExecuteNonQuery()
                        Next
                        OleDbSchemaTable.Dispose()
                        DvSchemaTable.Dispose()
                        OleDbSchemaTable = Nothing
                        DvSchemaTable = Nothing

                        Trans.Commit()

                End Select

            End If
        Catch ex As Exception
            ' The exception is kept in a local variable only and is not rethrown, so the caller
            ' cannot tell that the deletes failed.
            Dim loc_exception As Exception = ex
            If Not Trans Is Nothing Then
                Trans.Rollback()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Chooses which set of tables Truncate_Tabla empties.
    ''' </summary>
    Public Enum Tipo_Tablas
        Transaccionales
        Todas
        Individual
    End Enum
End Class
