Imports System.Windows.Forms

''' <summary>
''' Sends one DataRow to the server's web service under the point's credentials. Generar_Reserva
''' gets the row a server id, and Subir_Registro sends the row itself. Each walks HttpColeccion in
''' order, setting urlBaseMxBiox before each try and stopping at the first success.
''' </summary>
Public Class MxCl_SincSubidaUnica

#Region " Declaraciones "
    'Estas configuraciones permiten la sincronizacion usando una 
    'coleccion de direcciones ip del servidor 
    Private urlWsMxBiox As String = "/webservice/wsMxBiox_30.asmx"
    Private protocolWsMxBiox As String = "http://"
    ''' <summary>
    ''' This field is shared between the public loops and the private calls, and each call reads the
    ''' value set just before it. A blank value leaves the proxy on its default Url.
    ''' </summary>
    Public urlBaseMxBiox As String = ""
    ''' <summary>
    ''' Confirma_Reserva converts this with CLng, so a non-numeric value makes the upload fail in
    ''' its Catch and return False.
    ''' </summary>
    Private Id_Punto As String = "0"
    Private Pass_Punto As String = ""

#End Region

    Public Sub New(ByVal IdPunto As String, ByVal PassPunto As String)
        Id_Punto = IdPunto
        Pass_Punto = PassPunto
    End Sub

    ''' <summary>
    ''' Returns True at once, without any call, when id_servidor already holds a value. Otherwise it
    ''' is True only once some address reserves an id, and False when every address fails or
    ''' HttpColeccion is empty. The row must have this column, because it is indexed before any
    ''' check.
    ''' </summary>
    Public Function Generar_Reserva(ByRef objRegistro As Data.DataRow, ByRef objConfig As MxStdBioSign.MxCL_ConfXML) As Boolean

        Dim Respuesta As Boolean = False
        Dim id As String = ""

        If IsDBNull(objRegistro("id_servidor")) Then

            For Each id In objConfig.HttpColeccion
                urlBaseMxBiox = id
                ' objConfig doubles as the log, so each failing address writes its own error block
                ' before the next one is tried.
                Respuesta = Reserva_IdServer(objRegistro, objConfig)
                If Respuesta Then Exit For
            Next
        Else
            Respuesta = True
        End If

        Return Respuesta

    End Function

    ''' <summary>
    ''' ID_SERVIDOR is not checked here, and the row is sent as it stands. It carries a server id
    ''' only if one was set beforehand, as Generar_Reserva does. Returns False when every address
    ''' fails or HttpColeccion is empty.
    ''' </summary>
    Public Function Subir_Registro(ByRef objRegistro As Data.DataRow, ByRef objConfig As MxStdBioSign.MxCL_ConfXML) As Boolean

        Dim Respuesta As Boolean = False
        Dim id As String = ""


        For Each id In objConfig.HttpColeccion
            urlBaseMxBiox = id
            Respuesta = Confirma_Reserva(objRegistro, objConfig)
            If Respuesta Then Exit For
        Next

        Return Respuesta


    End Function

#Region " Metodos para obtener el ID de Servidor "
    'Funcion que recupera un id del servicio web
    Private Function Reserva_IdServer(ByRef objRegistro As Data.DataRow, Optional ByRef Objeto_Log As _
         MxStdBioSign.MxCL_ConfXML = Nothing) As Boolean
        Reserva_IdServer = False
        Dim idServer As Long = 0
        Dim wsBiox As wsMxBiox.wsMxBiox_30
        Dim strCadena As String = ""

        If Not IsNothing(objRegistro) Then
            wsBiox = New wsMxBiox.wsMxBiox_30

            If objRegistro.Table.Columns.Contains("ID_SERVIDOR") Then
                If IsDBNull(objRegistro("ID_SERVIDOR")) Then

                    Try
                        'Creando la url del webservice
                        If urlBaseMxBiox.Trim() <> "" Then wsBiox.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
                        ' The service is asked for an id for the lowercased table name. A reply of
                        ' 0 counts as no id and leaves the row unchanged.
                        idServer = wsBiox.MxBiox_Registros(LCase(objRegistro.Table.TableName), Id_Punto, _
                            Pass_Punto)
                        ' The proxy is set to Nothing after disposal, so the Finally block
                        ' disposes it only when an exception came before this point.
                        wsBiox.Dispose()
                        wsBiox = Nothing
                        If idServer = 0 Then
                            Reserva_IdServer = False
                        Else
                            objRegistro("ID_SERVIDOR") = CType(idServer, Long)
                            ' AcceptChanges makes the new id, and any other pending change, the
                            ' row's original value, so an Added row becomes Unchanged.
                            objRegistro.AcceptChanges()
                            Reserva_IdServer = True
                        End If
                    Catch ex As Exception
                        If Not IsNothing(Objeto_Log) Then
                            Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
                            Objeto_Log.EscribirLogs(" Error localizado en la sincronizacion de subida metodo Insertar_Registros.", _MxTipoLog.AvisoControlado)
                            Objeto_Log.EscribirLogs(" No puede generarse el ID de servidor del registro. ", _MxTipoLog.AvisoControlado)
                            If Not IsNothing(objRegistro) Then
                                Objeto_Log.EscribirLogs(" Detalle del Registro: ", _MxTipoLog.AvisoControlado)
                                If Not IsNothing(objRegistro.Table) Then
                                    Objeto_Log.EscribirLogs(String.Format("Tabla :{0}.", objRegistro.Table.TableName), _MxTipoLog.AvisoControlado)
                                    If Not IsNothing(idServer) Then
                                        ' idServer is still 0 when the service call itself threw.
                                        ' It holds the reserved id when the failure came from
                                        ' writing that id into the row.
                                        Objeto_Log.EscribirLogs(String.Format("ID de Servidor :{0}.", idServer.ToString()), _MxTipoLog.AvisoControlado)
                                    Else
                                        Objeto_Log.EscribirLogs("ID de Servidor :Sin Generarse.", _MxTipoLog.AvisoControlado)
                                    End If
                                    If objRegistro.Table.Columns.Contains("MX13_ID") Then
                                        Objeto_Log.EscribirLogs(String.Format("ID de Registro :{0}.", _
                                             objRegistro("MX13_ID")), _MxTipoLog.AvisoControlado)
                                    End If
                                End If
                            End If
                            
                            Objeto_Log.EscribirLogs(String.Format("Detalle de Error :{0}.", ex.Message), _MxTipoLog.AvisoControlado)
                            Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
                        End If
                        Reserva_IdServer = False
                    Finally
                        If Not IsNothing(wsBiox) Then wsBiox.Dispose()
                    End Try
                End If
            End If
        End If

    End Function

    'Funcion que hace la confirmación de reserva 
    Private Function Confirma_Reserva(ByRef objRegistro As Data.DataRow, Optional ByRef Objeto_Log As _
                       MxStdBioSign.MxCL_ConfXML = Nothing)

        Dim Confirmacion As Boolean = True
        Dim wsBiox As New wsMxBiox.wsMxBiox_30


        Try
            'Creando la url del webservice
            If urlBaseMxBiox.Trim() <> "" Then wsBiox.Url = protocolWsMxBiox & urlBaseMxBiox & urlWsMxBiox
            ' The compressed one-row DataSet is sent with the point id twice, once as a Long and
            ' once as text, each followed by the password. The service's reply is the result.
            Confirmacion = wsBiox.MxBioSign_EntradaCliente(encapsula_Dataset(objRegistro), CLng(Id_Punto), Pass_Punto, Id_Punto, Pass_Punto)
            wsBiox.Dispose()
            wsBiox = Nothing


        Catch ex As Exception
            If Not IsNothing(Objeto_Log) Then
                Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(" Error localizado en la sincronizacion de subida unica metodo Confirma_Reserva.", _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs(" No puede generarse el ID de servidor del registro. ", _MxTipoLog.AvisoControlado)
                If Not IsNothing(objRegistro) Then
                    Objeto_Log.EscribirLogs(" Detalle del Registro: ", _MxTipoLog.AvisoControlado)
                    If Not IsNothing(objRegistro.Table) Then
                        Objeto_Log.EscribirLogs(String.Format("Tabla :{0}.", objRegistro.Table.TableName), _MxTipoLog.AvisoControlado)
                        If objRegistro.Table.Columns.Contains("ID_SERVIDOR") Then
                            ' A DBNull id prints as an empty value, since DBNull converts to an
                            ' empty string.
                            Objeto_Log.EscribirLogs(String.Format("ID de Servidor :{0}.", objRegistro("ID_SERVIDOR")), _MxTipoLog.AvisoControlado)

                        Else
                            Objeto_Log.EscribirLogs("ID de Servidor :Sin Generarse.", _MxTipoLog.AvisoControlado)
                        End If
                        If objRegistro.Table.Columns.Contains("MX13_ID") Then
                            Objeto_Log.EscribirLogs(String.Format("ID de Registro :{0}.", objRegistro("MX13_ID")), _MxTipoLog.AvisoControlado)
                        End If
                    End If
                End If

                Objeto_Log.EscribirLogs(String.Format("Detalle de Error :{0}.", ex.Message), _MxTipoLog.AvisoControlado)
                Objeto_Log.EscribirLogs("-", _MxTipoLog.AvisoControlado)
            End If
            Confirmacion = False
        End Try

        Return Confirmacion

    End Function

    'Funcion que encapsula el registro en un dataset comprimido
    Private Function encapsula_Dataset(ByRef objRegistro As Data.DataRow) As Byte()

        ' A Nothing row yields Nothing, which Confirma_Reserva still passes to the service.
        encapsula_Dataset = Nothing

        If Not IsNothing(objRegistro) Then
            'Cargando la informacion en un dataset
            Dim objTable As New DataTable(objRegistro.Table.TableName)
            Dim objDs As DataSet
            Dim objNewRegistro As DataRow

            ' Clone copies the table's name and schema but no rows, so the DataSet holds exactly
            ' this row. ImportRow keeps the row's values and its RowState.
            objTable = objRegistro.Table.Clone()
            objTable.ImportRow(objRegistro)
            objDs = New DataSet
            ' The one table is wrapped in a DataSet because the compression routine takes a whole
            ' DataSet.
            objDs.Tables.Add(objTable)

            encapsula_Dataset = MxStdBioSign.MxCL_Compresion.CompressDataSet(objDs)
        End If

    End Function
#End Region

End Class
