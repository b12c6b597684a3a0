Imports System.Data.OleDb
''' <summary>
''' Runs a download sync for one client. It reads the recorded process row to set the date filter
''' and gets the table list, then downloads each table's file list. It applies all files in one
''' OleDb transaction and records the run's server dates only after a commit.
''' </summary>
Public Class MxCl_SincronizacionFragmentada

#Region " Declaraciones "
    Public Id_Punto As String
    Public Clave_Punto As String
    Private obx_Version As MxUpdateBioSign.MxFc_Update
    ''' <summary>
    ''' This is read from the server before the download and again after the commit. CDate(Nothing)
    ''' is Date.MinValue.
    ''' </summary>
    Private Fecha_Server As Date = CDate(Nothing)
#End Region

    Public Sub New(ByVal IdPunto As String, ByVal PassPunto As String)
        Id_Punto = IdPunto
        Clave_Punto = PassPunto
    End Sub

    ''' <summary>
    ''' Objeto_Conexion must already be open, since a transaction is begun on it. An exception in
    ''' the apply phase closes the progress form, rolls back if still possible and is rethrown.
    ''' </summary>
    Public Sub SincronizacionBajada(ByRef Objeto_Conexion As OleDb.OleDbConnection, _
            Objeto_Configuracion As MxStdBioSign.MxCL_ConfXML)

        Dim sTipoActualizacion As Object = Nothing
        Dim bSincronizacion As Boolean = False
        Dim bGeneracionDocumentos As Boolean = True
        Dim bLoteSincronizacion As Boolean = True

        Dim FormaEstado As frmStatus
        Dim ColecTablas As Collection
        Dim objSincClienteFragmentada As New MxCl_SincBajadaFragmentada(Objeto_Conexion, Objeto_Configuracion, Id_Punto, Clave_Punto)

        'Verificando si el procesamiento es incremental o completo
        'Si es incremental traemos el flag para poder hacer las consultas

        'Proceso de sincronizacion
        obx_Version = New MxUpdateBioSign.MxFc_Update(Id_Punto, Clave_Punto)

        ' Traer_Proceso is called again for each read here. When it returns no rows, the download
        ' object's filter fields are left as they were.
        If objSincClienteFragmentada.Traer_Proceso(Objeto_Configuracion.IDCliente).Rows.Count > 0 Then
            If IsDBNull(objSincClienteFragmentada.Traer_Proceso(Objeto_Configuracion.IDCliente).Rows(0)("MX66_FECINIBAJADA")) Then
                sTipoActualizacion = Nothing
            Else
                sTipoActualizacion = CDate(objSincClienteFragmentada.Traer_Proceso(Objeto_Configuracion.IDCliente).Rows(0)("MX66_FECINIBAJADA"))
            End If

            ' A stored date sets Fecha_Filtro and its text form, while a DBNull date clears both.
            If Not IsNothing(sTipoActualizacion) Then
                objSincClienteFragmentada.Fecha_Filtro = sTipoActualizacion
                objSincClienteFragmentada.AuxFechaHoraStr = Fecha_Str(sTipoActualizacion)
            Else
                objSincClienteFragmentada.Fecha_Filtro = Nothing
                objSincClienteFragmentada.AuxFechaHoraStr = ""
            End If
        End If

        'Si existe mas de un producto a actualizar, desplegara una ventana 
        '   para visualizar el procesamiento de la actualizacion.
        bSincronizacion = False
        Dim Id_PrxS As String = ""
        ' The first address whose TablasSincronizacion call sets bSincronizacion ends the loop.
        ' ColecTablas keeps the list from the last address tried, and that list drives the whole
        ' download.
        For Each Id_PrxS In Objeto_Configuracion.HttpColeccion
            objSincClienteFragmentada.urlBaseMxBiox = Id_PrxS
            ColecTablas = objSincClienteFragmentada.TablasSincronizacion()
            If objSincClienteFragmentada.bSincronizacion Then
                ' The form shows only when SHOWDIALOGSYNC reads as the number 1 and there is at
                ' least one table. For example, 1 with 12 tables gives a bar from 0 to 12. And
                ' evaluates both sides, and a value CDbl cannot convert throws.
                If CDbl(Objeto_Configuracion.ExtraerValoresXML(Objeto_Configuracion.RutaCofnXML, "SHOWDIALOGSYNC")) = 1 And ColecTablas.Count > 0 Then
                    bSincronizacion = True
                Else
                    bSincronizacion = False
                End If
                Exit For
            End If
        Next

        If bSincronizacion Then
            'Fijando el valor de barra de progreso
            FormaEstado = New frmStatus()
            FormaEstado.Show()
            FormaEstado.StatRange = 0
            FormaEstado.pbarStatus.Minimum = 0
            FormaEstado.pbarStatus.Maximum = ColecTablas.Count
        End If
        'Obteniendo la fecha del servidor
        Fecha_Server = obx_Version.TraerFechaServidor(Objeto_Configuracion.RutaCofnXML)

        ' The server date is read before any download, so the first date recorded after a commit
        ' is the one from the start of this run.
        If Not IsNothing(Fecha_Server) Then
            'Iniciando el proceso de sincronizacion 
            If objSincClienteFragmentada.IniciarSincronizacion Then
                'Descargando la informacion de la tabla
                'Almacenando los archivos xml de las tablas descargadas
                Dim strMessage As String
                Dim objColeccion As Collection
                Dim strTabla As String
                Dim NombreArchivo As String
                Dim bandera As Boolean
                ' Maps each table name to the collection of file names that Descargar_Tabla
                ' returned. A repeated table replaces its entry.
                Dim ColecArchivos As New Hashtable


                For Each strTabla In ColecTablas

                    ' Each table is tried on every address in turn until one returns a collection,
                    ' and Nothing counts as failure. For example, with three addresses, if the
                    ' first returns Nothing and the second a list, that list is kept and the third
                    ' is not called.
                    For Each Id_PrxS In Objeto_Configuracion.HttpColeccion
                        objSincClienteFragmentada.urlBaseMxBiox = Id_PrxS
                        objColeccion = objSincClienteFragmentada.Descargar_Tabla(strTabla)
                        If Not IsNothing(objColeccion) Then
                            If ColecArchivos.ContainsKey(strTabla) = True Then ColecArchivos.Remove(strTabla)
                            ColecArchivos.Add(strTabla, objColeccion)
                            bandera = True
                            Exit For
                        Else
                            bandera = False
                            objColeccion = Nothing
                        End If
                    Next
                    
                    ' A table that no address could download stops the loop and sets
                    ' bLoteSincronizacion False. The apply phase is then skipped and the empty
                    ' transaction rolled back.
                    If bandera = False Then
                        bLoteSincronizacion = False
                        Exit For
                    Else
                        'Actualizando el estado de barra
                        If bSincronizacion Then
                            FormaEstado.StatRange += 1
                            FormaEstado.UpdateBar()
                            FormaEstado.lblEstado.Text = "Generando " & FormaEstado.StatRange.ToString() & " de " & ColecTablas.Count.ToString()
                            FormaEstado.lblProcesando.Text = strTabla
                        End If

                    End If
                Next

                Dim objTransaccion As OleDbTransaction
                objTransaccion = Objeto_Conexion.BeginTransaction()
                Try
                'Iniciando el proceso de actualizacion
                'Actualizando la informacion de cada archivo xml
                If Not IsNothing(ColecArchivos) And bLoteSincronizacion Then
                    ' Hashtable keys come out in no set order, so tables are applied in an order
                    ' that need not match ColecTablas.
                    For Each strTabla In ColecArchivos.Keys
                        objColeccion = ColecArchivos(strTabla)
                        'Actualizando el estado de barra
                        If bSincronizacion Then
                            ' The bar restarts for each table and counts that table's files, for
                            ' example 0 to 5 for five files.
                            FormaEstado.StatRange = 0
                            FormaEstado.pbarStatus.Minimum = 0
                            FormaEstado.pbarStatus.Maximum = objColeccion.Count
                        End If
                        For Each NombreArchivo In objColeccion
                            For Each Id_PrxS In Objeto_Configuracion.HttpColeccion
                                objSincClienteFragmentada.urlBaseMxBiox = Id_PrxS
                                ' Each file is applied inside the shared transaction, trying each
                                ' address until one succeeds. EnviarConfirmacion is sent right
                                ' away, before the commit, so a later rollback does not undo
                                ' confirmations already sent.
                                bandera = objSincClienteFragmentada.SincronizarArchivoTabla(strTabla, NombreArchivo, objTransaccion)
                                If bandera = True Then
                                    objSincClienteFragmentada.EnviarConfirmacion(NombreArchivo)
                                    Exit For
                                End If
                            Next
                            
                            'Si falla un archivo se detiene la actualizacion
                            If bandera = False Then
                                bGeneracionDocumentos = False
                                Exit For
                            Else
                                'Actualizando el estado de barra
                                If bSincronizacion Then
                                    FormaEstado.StatRange += 1
                                    FormaEstado.UpdateBar()
                                    FormaEstado.lblEstado.Text = "Actualizando " & FormaEstado.StatRange.ToString() & " de " & objColeccion.Count()
                                    FormaEstado.lblProcesando.Text = strTabla
                                End If

                            End If
                        Next
                        If bGeneracionDocumentos = False Then
                            Exit For
                        End If
                    Next

                    ' One file that failed on every address rolls back every table applied so far.
                    If bGeneracionDocumentos = False Then
                        objTransaccion.Rollback()
                    Else
                        objTransaccion.Commit()
                    End If
                    ' Registrar_Proceso runs after the commit and outside the transaction. It
                    ' first records the date read before the download, then, in a separate call, a
                    ' date read again now.
                    If bGeneracionDocumentos Then
                        'Registrando el estado de la sincronizacion
                        objSincClienteFragmentada.Registrar_Proceso(Objeto_Configuracion.IDCliente, Fecha_Server, Nothing, Nothing, Nothing, "")

                        'Obteniendo la nueva fecha de actualizacion
                        Fecha_Server = obx_Version.TraerFechaServidor(Objeto_Configuracion.RutaCofnXML)
                        'registrando la fecha y hora de la sincronizacion 
                        If Not IsNothing(Fecha_Server) Then objSincClienteFragmentada.Registrar_Proceso(Objeto_Configuracion.IDCliente, Nothing, Fecha_Server, Nothing, Nothing, "")
                    End If

                Else
                    objTransaccion.Rollback()
                End If
                Catch
                    If bSincronizacion Then
                        FormaEstado.Close()
                        FormaEstado.Dispose()
                        FormaEstado = Nothing
                        bSincronizacion = False
                    End If
                    ' After Commit or Rollback the transaction's Connection is Nothing. An
                    ' exception raised later, for example by Registrar_Proceso, is therefore
                    ' rethrown without a second rollback.
                    If Not IsNothing(objTransaccion.Connection) Then objTransaccion.Rollback()
                    Throw
                Finally
                    objTransaccion.Dispose()
                End Try
            End If
        End If

        If bSincronizacion Then
            FormaEstado.Close()
            FormaEstado.Dispose()
            FormaEstado = Nothing
        End If

        obx_Version = Nothing
    End Sub


End Class
