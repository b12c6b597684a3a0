''' <summary>
''' Synchronizes a local OleDb database with a server in two directions, using MxCl_SincBajada to
''' download and MxCl_SincSubida to upload. The download path reads the client's last download start
''' date as a filter, picks the first configured URL that reports synchronization, downloads every
''' table, and then applies all of them inside one transaction that is committed or rolled back as a
''' unit. The upload path inserts and then updates records, trying each URL in turn. Both paths read
''' the server time through objVersion into the shared Fecha_Server field, and record process times
''' only when every step succeeded. Validar_Registro checks whether a row's key values appear in a
''' server table.
''' </summary>
Public Class MxCL_Sincronizacion
    Public idPuntoSt As String 'Identificador del punto.
    Public PassPuntoSt As String
    Private objVersion As MxUpdateBioSign.MxFc_Update
    ''' <summary>
    ''' Server time read through objVersion; the value Nothing (DateTime.MinValue) means the time
    ''' could not be obtained, and both sync methods then skip all work.
    ''' </summary>
    Private Fecha_Server As DateTime = Nothing
    ''' <summary>
    ''' Computed once, from the working directory at the moment the object is created.
    ''' </summary>
    Public Directorio_Log As String = System.IO.Directory.GetCurrentDirectory() & System.IO.Path.DirectorySeparatorChar & "Log" 'Directorio_Log = a "direccion_del_proyecto" & "\Log"
    Public Sub New(ByVal IdPunto As String, ByVal PassPunto As String)
        'Constructor
        idPuntoSt = IdPunto
        PassPuntoSt = PassPunto
    End Sub

    ''' <summary>
    ''' Download flow: set the date filter, choose a URL and table list, download all tables, apply
    ''' them in one transaction, then record the process times.
    ''' </summary>
    Sub SincronizacionBajada(ByRef cnConexion As OleDb.OleDbConnection, ByVal ConfXML As MxStdBioSign.MxCL_ConfXML, ByVal password As String)
        Dim fechaUltimoProceso As Object
        Dim TodoBienDescarga As Boolean = True
        Dim TodoBienBajada As Boolean = True
        Dim Nombre_Tabla As String
        Dim Tablas_Sincronizar As Collection
        Dim Result_Sinc As Boolean
        Dim objStatus As frmStatus
        Dim objTransaccion As OleDb.OleDbTransaction
        fechaUltimoProceso = Nothing
        Dim objSyncBajada As New MxCl_SincBajada(cnConexion, ConfXML, password, idPuntoSt, PassPuntoSt)
        objVersion = New MxUpdateBioSign.MxFc_Update(idPuntoSt, PassPuntoSt)

        ' Traer_Proceso is called again for each read; with no row for the client, the filter
        ' fields stay unset.
        If objSyncBajada.Traer_Proceso(ConfXML.IDCliente).Rows.Count > 0 Then
            If IsDBNull(objSyncBajada.Traer_Proceso(ConfXML.IDCliente).Rows(0).Item("MX66_FECINIBAJADA")) Then
                fechaUltimoProceso = Nothing
            Else
                fechaUltimoProceso = CDate(objSyncBajada.Traer_Proceso(ConfXML.IDCliente).Rows(0).Item("MX66_FECINIBAJADA"))
            End If
            If Not IsNothing(fechaUltimoProceso) Then
                objSyncBajada.fecha_filtro = CDate(fechaUltimoProceso)
                objSyncBajada.AuxFechaHoraStr = Fecha_Str(CDate(fechaUltimoProceso))
            Else
                objSyncBajada.AuxFechaHoraStr = ""
            End If
        End If
        Dim ShowsyncStatus As Boolean = False
        ' Stops at the first URL whose bSincronizacion is true; Tablas_Sincronizar keeps the list
        ' from the last URL tried, even when none of them reported synchronization.
        For Each i As String In ConfXML.HttpColeccion
            objSyncBajada.urlBaseMxBiox = i
            Tablas_Sincronizar = objSyncBajada.TablasSincronizacion
            If objSyncBajada.bSincronizacion Then
                ' The dialog is shown only when SHOWDIALOGSYNC converts to 1 and there is at least
                ' one table.
                If CDbl(ConfXML.ExtraerValoresXML(ConfXML.RutaCofnXML, "SHOWDIALOGSYNC")) = 1 And Tablas_Sincronizar.Count > 0 Then
                    ShowsyncStatus = True
                Else
                    ShowsyncStatus = False
                End If
                Exit For
            End If
        Next

        If ShowsyncStatus = True Then
            objStatus = New frmStatus
            objStatus.Show()
            objStatus.StatRange = 0
            objStatus.pbarStatus.Minimum = 0
            objStatus.pbarStatus.Maximum = Tablas_Sincronizar.Count
        End If

        ' This time is read before any download and is recorded as the first marker if everything
        ' succeeds.
        Fecha_Server = objVersion.TraerFechaServidor(ConfXML.RutaCofnXML)
        If Fecha_Server <> Nothing Then
            ' Each table is tried against the URLs in order until one succeeds; Result_Sinc keeps
            ' the outcome of the last attempt, so a table that fails on all URLs stops the phase.
            For Each Nombre_Tabla In Tablas_Sincronizar
                For Each i As String In ConfXML.HttpColeccion
                    objSyncBajada.urlBaseMxBiox = i
                    Result_Sinc = objSyncBajada.DescargarTabla(Nombre_Tabla)
                    If Result_Sinc Then Exit For
                Next
                If ShowsyncStatus = True Then
                    objStatus.StatRange += 1
                    objStatus.UpdateBar()
                    objStatus.lblEstado.Text = "Descargando " & objStatus.StatRange & " de " & Tablas_Sincronizar.Count.ToString
                    objStatus.lblProcesando.Text = Nombre_Tabla
                End If
                If Not Result_Sinc Then
                    TodoBienDescarga = False
                    Exit For
                End If
            Next
            ' Local data is changed only after every download succeeded, so a failed download
            ' leaves the database untouched.
            If TodoBienDescarga Then
                If ShowsyncStatus = True Then
                    objStatus.StatRange = 0
                    objStatus.pbarStatus.Minimum = 0
                    objStatus.pbarStatus.Maximum = Tablas_Sincronizar.Count
                End If
                'Abrir transaccion
                objTransaccion = cnConexion.BeginTransaction
                For Each Nombre_Tabla In Tablas_Sincronizar
                    For Each i As String In ConfXML.HttpColeccion
                        objSyncBajada.urlBaseMxBiox = i
                        Result_Sinc = objSyncBajada.SincronizarTabla(Nombre_Tabla, objTransaccion)
                        If Result_Sinc Then Exit For
                    Next
                    If ShowsyncStatus = True Then
                        objStatus.StatRange += 1
                        objStatus.UpdateBar()
                        objStatus.lblEstado.Text = "Actualizando " & objStatus.StatRange & " de " & Tablas_Sincronizar.Count.ToString
                        objStatus.lblProcesando.Text = Nombre_Tabla
                    End If
                    If Not Result_Sinc Then
                        TodoBienBajada = False
                        Exit For
                    End If
                Next
                If Not TodoBienBajada Then
                    'Hacer rollback
                    objTransaccion.Rollback()
                Else
                    'Hace commit 
                    objTransaccion.Commit()
                End If
            End If
            ' Two calls: the time read before the download goes in the second argument, then a
            ' freshly read server time goes in the third. The second call is made only if that
            ' read succeeds.
            If TodoBienDescarga And TodoBienBajada Then
                objSyncBajada.Registrar_Proceso(ConfXML.IDCliente, Fecha_Server, Nothing, Nothing, Nothing, "")
                Fecha_Server = objVersion.TraerFechaServidor(ConfXML.RutaCofnXML)
                If Fecha_Server <> Nothing Then
                    objSyncBajada.Registrar_Proceso(ConfXML.IDCliente, Nothing, Fecha_Server, Nothing, Nothing, "")
                End If
            End If
        End If

        ' The dialog exists only when ShowsyncStatus is true, so closing it is guarded the same
        ' way.
        If ShowsyncStatus = True Then
            objStatus.Close()
            objStatus.Dispose()
            objStatus = Nothing
        End If
        objVersion = Nothing
    End Sub

    ''' <summary>
    ''' Upload flow: filter by the last upload start date, insert then update records on the server,
    ''' then record the upload times.
    ''' </summary>
    Sub SincronizacionSubida(ByRef cnConexion As OleDb.OleDbConnection, ByRef ConfXML As MxStdBioSign.MxCL_ConfXML, ByVal password As String)
        Dim objSyncSubida As New MxCl_SincSubida(cnConexion, ConfXML, idPuntoSt, PassPuntoSt)
        Dim objSyncBajada As New MxCl_SincBajada(cnConexion, ConfXML, password, idPuntoSt, PassPuntoSt)
        ' Assigning Nothing to a DateTime gives DateTime.MinValue, and the later checks against
        ' Nothing compare with that value.
        Dim fechaUltimoProceso As DateTime = Nothing
        Dim InsertOK As Boolean
        Dim UpdateOK As Boolean
        If objSyncBajada.Traer_Proceso(ConfXML.IDCliente).Rows.Count > 0 Then
            If IsDBNull(objSyncBajada.Traer_Proceso(ConfXML.IDCliente).Rows(0).Item("MX66_FECINISUBIDA")) Then
                fechaUltimoProceso = Nothing
            Else
                ' The value is assigned without CDate, relying on implicit conversion to DateTime.
                fechaUltimoProceso = objSyncBajada.Traer_Proceso(ConfXML.IDCliente).Rows(0).Item("MX66_FECINISUBIDA")
            End If

            If fechaUltimoProceso <> Nothing Then
                objSyncSubida.fecha_filtro = fechaUltimoProceso
                objSyncSubida.AuxFechaHoraStr = Fecha_Str(fechaUltimoProceso)
            Else
                objSyncSubida.AuxFechaHoraStr = ""
            End If
        End If
        objVersion = New MxUpdateBioSign.MxFc_Update(idPuntoSt, PassPuntoSt)
        Fecha_Server = objVersion.TraerFechaServidor(ConfXML.RutaCofnXML)
        If Fecha_Server <> Nothing Then
            ' Set before inserting and updating, so both operations see the same server time.
            objSyncSubida.fecha_servidor = Fecha_Server
            ' Insert and update each try the URLs in order. They are separate loops, so the update
            ' is still attempted when the insert failed on every URL.
            For Each i As String In ConfXML.HttpColeccion
                objSyncSubida.urlBaseMxBiox = i
                InsertOK = objSyncSubida.Insertar_Registros(ConfXML)
                If InsertOK Then Exit For
            Next
            For Each i As String In ConfXML.HttpColeccion
                objSyncSubida.urlBaseMxBiox = i
                UpdateOK = objSyncSubida.Actualizar_Registros(ConfXML)
                If UpdateOK Then Exit For
            Next
            ' The upload markers are written only when both the insert and the update succeeded,
            ' so a partial upload is repeated from the old date on the next run.
            If InsertOK And UpdateOK Then
                objSyncBajada.Registrar_Proceso(ConfXML.IDCliente, Nothing, Nothing, Fecha_Server, Nothing, "")
                Fecha_Server = objVersion.TraerFechaServidor(ConfXML.RutaCofnXML)
                If Fecha_Server <> Nothing Then
                    objSyncBajada.Registrar_Proceso(ConfXML.IDCliente, Nothing, Nothing, Nothing, Fecha_Server, "")
                End If
            End If
        End If

        objSyncSubida = Nothing
        objSyncBajada = Nothing
        objVersion = Nothing
    End Sub
    ''' <summary>
    ''' Returns True when the row's values in every key column match at least one row of
    ''' objTablaServer. The connection and transaction parameters are not used by the shown code.
    ''' </summary>
    Function Validar_Registro(ByRef objColumKey() As DataColumn, ByRef objRowData As DataRow, ByVal objTablaServer As DataTable, ByRef objConeccion As OleDb.OleDbConnection, Optional ByRef objtrans As OleDb.OleDbTransaction = Nothing) As Boolean
        Dim objSQLAdapter As OleDb.OleDbDataAdapter
        Dim objTablaConsulta As New DataTable
        Dim objColumnDoc As DataColumn
        Dim strFiltro As String
        Dim objRowDatos As DataRow
        Validar_Registro = False
        For Each objColumnDoc In objColumKey
            ' Example: key columns ID and COD with values 5 and 7 build "ID= 5 and COD= 7 and ".
            ' Values are concatenated without quotes.
            strFiltro &= objColumnDoc.ColumnName & "= " & objRowData.Item(objColumnDoc.ColumnName) & " and "
        Next
        ' Cutting the last 4 characters removes the trailing "and", leaving "ID= 5 and COD= 7 "
        ' with a harmless trailing space.
        strFiltro = Left(strFiltro, strFiltro.Length - 4)
        ' DataTable.Select evaluates the filter against the in-memory server table. No database
        ' query is made.
        If objTablaServer.Select(strFiltro).Length > 0 Then
            Validar_Registro = True
        End If
    End Function

End Class
