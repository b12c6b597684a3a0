Option Explicit On 
Imports System.Data
Imports System.Data.OleDb
Imports MxStdBioSign.MxCL_Compresion
Imports MxStdBioSign.MxCL_ConfXML
''' <summary>
''' Pulls event records from a remote web service and merges them into a local OleDb table, matching
''' incoming rows to local ones by a server-assigned id column.
''' </summary>
Public Class MxCl_SinEventos

    ''' <summary>
    ''' Connection supplied by the caller and never opened or closed here; the merge only runs while
    ''' it is already open.
    ''' </summary>
    Private obx_Conexion As OleDbConnection
    ''' <summary>
    ''' Relative service path appended to each configured host to build the endpoint URL.
    ''' </summary>
    Dim urlServer As String = "/WebService/wsMxBiox_30.asmx"
    ''' <summary>
    ''' Local table that receives the merged events; its column named by Campo_Clave must also exist
    ''' in the service reply.
    ''' </summary>
    Const Tabla_Eventos As String = "MX13_REG_EVENTO"
    Const Campo_Clave As String = "ID_SERVIDOR"

    ''' <summary>
    ''' The argument is cast to OleDbConnection, so any other object type throws
    ''' InvalidCastException here.
    ''' </summary>
    Public Sub New(ByRef ConexionSQL As Object)
        obx_Conexion = CType(ConexionSQL, OleDbConnection)
    End Sub

    ''' <summary>
    ''' Tries the configured servers in order until one returns a reply, then merges the reply's
    ''' first table into the events table; if every server fails, nothing is merged.
    ''' </summary>
    Public Sub Sincroniza_EventosServidor(ByVal Id_Persona As Long, ByVal Id_Sucursal As Long, _
                                            ByVal Id_Cliente As Long, ByVal Numero_Punto As Long, _
                                            ByVal Clave_Punto As String, ByVal Archivo_Configuracion As String)

        Dim vxDs_Resp As DataSet
        Dim Servidor_IP As String
        Dim Act_Cahe As Boolean = False

        Dim vx_WsBiox As New MxSincronizacion.wsMxBiox.wsMxBiox_30
        Dim vx_Conf As New MxStdBioSign.MxCL_ConfXML(Archivo_Configuracion)

        ' With two hosts listed, a failure on the first leaves the flag False and the second is
        ' tried; the first success ends the loop.
        For Each Servidor_IP In vx_Conf.HttpColeccion
            Try
                vx_WsBiox.Url = "http://" & Servidor_IP & urlServer
                ' The service returns compressed data, which DecompressDataSet turns back into a
                ' DataSet; the numeric ids are sent as strings.
                vxDs_Resp = DecompressDataSet(vx_WsBiox.MxBioSign_BajaRegistro(CStr(Id_Persona), CStr(Id_Sucursal), _
                                                                            CStr(Id_Cliente), CStr(Numero_Punto), _
                                                                            Clave_Punto))
                Act_Cahe = True
            Catch ex As Exception
                Act_Cahe = False
            End Try

            If Act_Cahe Then
                Exit For
            End If
        Next

        ' Configuration and proxy are released as soon as the loop ends, before the local update
        ' starts.
        vx_Conf = Nothing
        vx_WsBiox.Dispose()
        vx_WsBiox = Nothing

        'Actualizamos el dataset devuelto por el web service
        If Not IsNothing(vxDs_Resp) Then
            ' Only the first table of the reply is merged, and its rows must carry the key column
            ' because each row's filter is built from it.
            Me.Actualiza_TablaEventos(vxDs_Resp.Tables(0), Tabla_Eventos, Campo_Clave, obx_Conexion)
            vxDs_Resp.Dispose()
        End If
        vxDs_Resp = Nothing


    End Sub


    ''' <summary>
    ''' Loads the whole target table, inserts incoming rows whose key is absent, and overwrites a
    ''' matched row only when both rows have a FECHAACTUALIZACION value and the local one is not
    ''' newer; all changes go back in a single Update, and any exception is caught and discarded.
    ''' </summary>
    Public Sub Actualiza_TablaEventos(ByRef Tabla_Envio As DataTable, ByVal Nombre_Tabla As String, ByVal Campo_ClaveExterno As String, ByRef Conexion_BD As OleDbConnection)
        Dim Dx_Datos As New DataSet
        Dim Da_UpLoad As OleDbDataAdapter
        Dim Cb_Dataset As OleDbCommandBuilder
        Dim Reg_Select() As DataRow
        Dim Llave_Busqueda_Array() As DataColumn
        Dim Reg_Dataset As DataRow
        Dim Filtro As String = String.Empty
        Dim vxFechaActServidor As Object = Nothing
        Dim vxFechaActDataSet As Object = Nothing
        Dim Select_Datos As String

        Try
            If Conexion_BD.State = ConnectionState.Open Then
                Select_Datos = "SELECT * FROM " & Nombre_Tabla
                Da_UpLoad = New OleDbDataAdapter(Select_Datos, Conexion_BD)
                ' AddWithKey loads the primary key and auto-increment flags, which the command
                ' builder and the column skip below depend on.
                Da_UpLoad.MissingSchemaAction = MissingSchemaAction.AddWithKey
                Da_UpLoad.Fill(Dx_Datos, Nombre_Tabla)
                ' The builder attaches to the adapter and generates the INSERT and UPDATE commands
                ' that Update uses later.
                Cb_Dataset = New OleDbCommandBuilder(Da_UpLoad)

                If Tabla_Envio.Rows.Count > 0 Then
                    For Each Fila_Envio As DataRow In Tabla_Envio.Rows
                        ' A row whose key is 42 gives the filter "ID_SERVIDOR=42"; the value is
                        ' inserted unquoted.
                        Filtro = Campo_ClaveExterno & "=" & Fila_Envio(Campo_ClaveExterno)
                        Reg_Select = Dx_Datos.Tables(0).Select(Filtro)
                        ' With no local match, a new row is added, copying only the columns both
                        ' tables share; local-only columns keep their defaults.
                        If Reg_Select.Length = 0 Then
                            Reg_Dataset = Dx_Datos.Tables(0).NewRow
                            For Each column_Envio As DataColumn In Dx_Datos.Tables(0).Columns
                                If Tabla_Envio.Columns.Contains(column_Envio.ColumnName) Then
                                    Reg_Dataset(column_Envio.ColumnName) = Fila_Envio(column_Envio.ColumnName)
                                End If
                            Next
                            Dx_Datos.Tables(0).Rows.Add(Reg_Dataset)
                        Else
                            ' If several local rows match, only the first one is considered.
                            Reg_Dataset = Reg_Select(0)
                            ' Traer_CampoFila returns Nothing when a table lacks the column, which
                            ' skips the overwrite.
                            vxFechaActServidor = Traer_CampoFila(Reg_Dataset, "FECHAACTUALIZACION")
                            vxFechaActDataSet = Traer_CampoFila(Fila_Envio, "FECHAACTUALIZACION")
                            If Not IsNothing(vxFechaActServidor) And Not IsDBNull(vxFechaActServidor) And Not IsNothing(vxFechaActDataSet) And Not IsDBNull(vxFechaActDataSet) Then
                                ' The comparison is late-bound, and equal timestamps still
                                ' overwrite, so a row sent again is applied again.
                                If vxFechaActServidor <= vxFechaActDataSet Then
                                    For Each ColDataSet As DataColumn In Dx_Datos.Tables(0).Columns
                                        If Tabla_Envio.Columns.Contains(ColDataSet.ColumnName) Then
                                            ' Auto-increment columns are skipped so the local
                                            ' identity value is kept.
                                            If Dx_Datos.Tables(0).Columns(ColDataSet.ColumnName).AutoIncrement = False Then
                                                Reg_Dataset(ColDataSet.ColumnName) = Fila_Envio(ColDataSet.ColumnName)
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    Next
                    ' Runs only when the incoming table had rows, and sends every added and
                    ' modified row in one call.
                    Da_UpLoad.Update(Dx_Datos, Nombre_Tabla)
                    Reg_Select = Nothing
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub


End Class
