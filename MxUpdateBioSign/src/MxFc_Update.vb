Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports MxUpdateBioSign.MxWs_Versionador
Imports MxStdBioSign
Module MxFc_Zip
    ''' <summary>
    ''' Extracts each file entry of Ruta\VersionServer\SetupBioSign.zip into that same version
    ''' folder by streaming it through SharpZipLib's ZipInputStream. Afterwards it can keep a copy
    ''' of the archive with a ".descomprimido" suffix and then delete the original. For example,
    ''' with VersionServer "5.2" and Ruta "C:\App", it reads C:\App\5.2\SetupBioSign.zip and writes
    ''' the entries into C:\App\5.2. Archive and I/O errors reach the caller after the streams are
    ''' closed.
    ''' </summary>
    Public Sub Descomprimir(ByVal VersionServer As String, ByVal Ruta As String, Optional ByVal eliminar As Boolean = False, Optional ByVal renombrar As Boolean = False)
        ' The archive name is fixed, so the package must already sit under exactly this name
        ' inside the version folder.
        Dim RutaZIP As String = Ruta + "\" + VersionServer + "\SetupBioSign.zip"
        If Not RutaZIP.ToLower.EndsWith(".zip") Then
            RutaZIP = System.IO.Directory.GetFiles(RutaZIP, "*.zip")(0)
        End If
        ' The file is opened before the Try, so a missing archive throws here and there is nothing
        ' to close yet.
        Dim fsZipIn As System.IO.FileStream = System.IO.File.OpenRead(RutaZIP)
        Dim streamZip As New ZipInputStream(fsZipIn)
        Try

        Dim entrada As ZipEntry
        Dim destPath As String
        ' The loop ends when GetNextEntry returns Nothing, after the last entry. Each call
        ' positions streamZip at the start of that entry's data, so the Read loop below sees only
        ' that entry's bytes.
        While True
            entrada = streamZip.GetNextEntry()
            If entrada Is Nothing Then
                Exit While
            End If
            ' Directory entries carry no data. Folders are created on demand instead, when
            ' File.Create reports a missing directory.
            If entrada.IsDirectory Then
                Continue While
            End If
            ' Path.GetFileName drops any folder part of the entry name, so the archive is
            ' flattened. For example, "bin/a.dll" and "a.dll" both land at VersionServer\a.dll,
            ' and a later entry with the same file name overwrites an earlier one.
            destPath = Ruta + "\" + VersionServer + "\" + System.IO.Path.GetFileName(entrada.Name)

            'If file already exists overwrite, good for updates
            Dim fs As FileStream
            Try
                ' File.Create truncates an existing file, so extracting again replaces the earlier
                ' copies.
                fs = File.Create(destPath)
            Catch ex As DirectoryNotFoundException
                ' Only the missing-folder case is retried, once, after creating the folder. Any
                ' other exception, such as access denied or a file in use, leaves the Sub through
                ' the outer Finally.
                System.IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(destPath))
                fs = File.Create(destPath)
            End Try


            'Change buffer lenght if needed
            Dim buffer(2048) As Byte
            Dim size As Integer

            Try
            Do
                ' Read returns up to buffer.Length decompressed bytes of the current entry and 0
                ' at its end. Only size bytes are written, so a short last chunk adds no padding.
                size = streamZip.Read(buffer, 0, buffer.Length)
                If size > 0 Then
                    fs.Write(buffer, 0, size)
                Else
                    Exit Do
                End If
            Loop

            Finally
            ' Closing in Finally releases the output file even when a read or write throws.
            fs.Close()
            End Try
        End While
        Finally
        ' Runs whether the extraction finished or failed, so the archive is no longer held open by
        ' the time the copy or delete below runs.
        streamZip.Close()
        End Try
        If renombrar Then
            ' File.Copy throws if a ".descomprimido" file from an earlier run already exists.
            System.IO.File.Copy(RutaZIP, RutaZIP + ".descomprimido")
        End If

        ' When both flags are set, the copy above is made first, so the ".descomprimido" copy
        ' survives the delete.
        If eliminar Then
            System.IO.File.Delete(RutaZIP)
        End If

    End Sub
End Module
''' <summary>
''' Chequear el Update con el Servidor y descargar la version actualizada.
''' </summary>
Public Class MxFc_Update
    ''' <summary>
    ''' The point identifier, sent as the first argument of every web-service call in this class
    ''' together with PassClienteU.
    ''' </summary>
    Public NpuntoU As String
    Public PassClienteU As String
    Private URLPagina As String = "/WebService/MxWs_Versionador_20.asmx"

    ''' <summary>
    ''' Only stores the credentials. Because the fields are public, callers can change them later
    ''' and the next call picks up the new values.
    ''' </summary>
    Public Sub New(ByVal idpunto As String, ByVal pass As String)
        NpuntoU = idpunto
        PassClienteU = pass

    End Sub

    ''' <summary>
    ''' TRAE DESDE LA BASE DE DATOS LA VERSION MAS ACTUAL, SI NO LA ENCUENTRA RETORNA EL VALOR "-1"
    ''' </summary>
    ''' <returns>STRING - VERSIONSERVER</returns>
    Public Function TraerVersionDelServidor(ByVal HTTPXML As String) As String
        ' Queries a single host. Any failure, such as an unreachable host or a SOAP fault,
        ' collapses into "-1", which LiveUpdate treats as "try the next host". A version string
        ' "-1" sent by the server itself cannot be told apart from a failure.
        Try
            Dim VersionServer As String
            ' A new proxy is created for each call, and its built-in default URL is replaced on
            ' the next line.
            Dim ws9 As New MxWs_Versionador.MxWs_Versionador_20
            ws9.Url = "http://" + HTTPXML + URLPagina
            VersionServer = ws9.TraeVersion(NpuntoU, PassClienteU)
            TraerVersionDelServidor = VersionServer
        Catch ex As Exception
            TraerVersionDelServidor = "-1"
        End Try
    End Function

    ''' <summary>
    ''' OBTENER LA FECHA ACTUAL DESDE EL SERVIDOR WEB 
    ''' </summary>
    ''' <returns>Date</returns>
    Public Function TraerFechaServidor(ByVal HTTPXML As String) As Date
        ' rfs marks that a host answered without throwing. The loop stops at the first such host,
        ' even when its answer is empty.
        Dim rfs As Boolean = False
        Dim Http As String = ""
        Dim FechaServidor As Date = Nothing
        Dim respuesta = ""

        ' Here HTTPXML is handed to the configuration reader rather than used as a host name.
        ' HttpColeccion supplies the candidate hosts in order.
        Dim xml As New MxCL_ConfXML(HTTPXML)

        For Each Http In xml.HttpColeccion
            Try
                Dim ws8 As New MxWs_Versionador.MxWs_Versionador_20
                ws8.Url = "http://" + Http + URLPagina
                respuesta = ws8.Nueva_Fecha_Servidor(NpuntoU, PassClienteU)
                If respuesta <> "" Then
                    ' The raw text is normalized by AjustarValoresFechaHora and then converted by
                    ' DataSet_FechaHora. A parse exception is caught below and counts as a failed
                    ' host, so the next host is tried.
                    FechaServidor = MxCl_ZonaHoraria.DataSet_FechaHora(MxCl_ZonaHoraria.AjustarValoresFechaHora(respuesta))
                Else
                    ' Nothing for a Date is Date.MinValue, so callers must test for that value
                    ' rather than for a null.
                    FechaServidor = Nothing
                End If
                ws8.Dispose()
                ws8 = Nothing
                rfs = True
            Catch ex As Exception
                rfs = False
            End Try
            If rfs Then
                Exit For
            End If
        Next
        ' When every host fails or the collection is empty, the result is also Date.MinValue, so
        ' "no answer" and "empty answer" look the same to the caller.
        If Not rfs Then
            FechaServidor = Nothing
        End If
        Return FechaServidor
    End Function

    ''' <summary>
    ''' Asks the first host that answers without an exception to validate Version and TamañoBD for
    ''' the point, passing a single space as the client argument. One proxy instance is reused and
    ''' only its Url changes per host. The result is the server's string, or Nothing when every host
    ''' throws or there are no hosts.
    ''' </summary>
    Public Function validar_VersionServer(ByVal HTTPXML As String, ByVal IdPunto As String, ByVal Password As String, ByVal Version As String, ByVal TamañoBD As Double) As String
        Dim rfs As Boolean = False
        Dim Http As String = ""
        Dim cValida As String = Nothing
        Dim ws5 As New MxWs_Versionador.MxWs_Versionador_20
        Dim xml As New MxCL_ConfXML(HTTPXML)
        For Each Http In xml.HttpColeccion
            Try
                ws5.Url = "http://" + Http + URLPagina
                cValida = ws5.valida_Version17(IdPunto.ToString, Password, Version, TamañoBD, " ")
                rfs = True
            Catch ex As Exception
                rfs = False

            End Try
            If rfs Then
                Exit For
            End If
        Next
        Return cValida


    End Function


#Region "Metodos Descarga Archivo"

    ''' <summary>
    ''' Downloads Versiones/{Version}/biosign.zip from host HTTPXML and saves it as SetupBioSign.bio
    ''' in RutaDeDescarga, replacing any existing file. It returns 1 on success and 0 on any
    ''' exception, and LiveUpdate tests the result with &lt;&gt; 0. RutaDeDescarga must already
    ''' exist.
    ''' </summary>
    Public Function DescargaZIP(ByVal RutaDeDescarga As String, ByVal HTTPXML As String, ByVal Version As String) As Long

        Dim urlAddress As String = ""
        Dim myWebClient As New System.Net.WebClient
        Try

            'Se Conecta con el servicio Web que esta en el server y obtiene la direccion del numero de punto
            urlAddress = "http://" & HTTPXML & "/Versiones/" & Version & "/biosign.zip"
            myWebClient.DownloadFile(urlAddress, RutaDeDescarga + "\SetupBioSign" + ".bio") 'Descarga el archivo
            DescargaZIP = 1

        Catch ex As Exception
            DescargaZIP = 0
        End Try
        ' Placed after the Try so that the client is released in both outcomes.
        myWebClient.Dispose()
        myWebClient = Nothing


    End Function
#End Region


    ''' <summary>
    ''' Actualiza el BioSign en el equipo.
    ''' </summary>
    ''' <param name="Ruta">Ruta local del equipo cliente.</param>
    ''' <returns>Version de BioSIgn en que se actualizó. </returns>
    Public Function LiveUpdate(ByVal Ruta As String, ByVal PathXML As String) As Double
        ' Returns 2 when none of the hosts HTTP2 to HTTP4 in the configuration answers the version
        ' query. Returns 1 when a package was downloaded and NEWVERSION was written, and 0 when
        ' every download failed or an exception occurred. When no download is needed, nothing is
        ' assigned and the Double default 0 is returned.
        Dim myWebClient As New System.Net.WebClient
        Dim xml As MxCL_ConfXML
        Dim MsjLog As String
        Dim recibi As Integer
        Dim VersionServer As String
        xml = New MxCL_ConfXML(PathXML)
        MsjLog = ""
        recibi = 0
        Dim RutaLog As String = Ruta + "\Log"
        Dim i As Integer
        ' Hosts are read from the configuration keys HTTP2, HTTP3 and HTTP4 in that order. The
        ' first one that returns something other than "-1" supplies VersionServer.
        For i = 2 To 4 Step 1
            VersionServer = TraerVersionDelServidor(xml.ExtraerValoresXML(PathXML, "HTTP" + i.ToString))
            If Not VersionServer = "-1" Then
                recibi = 1
                Exit For
            End If
        Next

        If recibi Then

            ' For example, Ruta "C:\BioSign" with version "3.1" gives C:\BioSign\Update\3.1.
            Dim Rutadetrabajo As String = Ruta & "\Update" & "\" + VersionServer 'NO SOPORTA ESPACIOS EN LA RUTA
            Try
                Dim bio As Double = 0.0
                ' bio = 1.0 flags a missing package. It forces a download even when the recorded
                ' version already matches.
                If Not System.IO.File.Exists(Rutadetrabajo & "\SetupBioSign" + ".bio") Then
                    bio = 1.0
                End If
                ' This is a string comparison with the stored value, so "3.10" and "3.1" count as
                ' different versions.
                If xml.VersionUpgrade <> VersionServer Or bio = 1.0 Then
                    If System.IO.Directory.Exists(Rutadetrabajo) = True Then
                        ' The recursive delete discards stale or partial files from earlier
                        ' attempts before the new download.
                        System.IO.Directory.Delete(Rutadetrabajo, True)
                    End If
                    System.IO.Directory.CreateDirectory(Rutadetrabajo)
                    recibi = 0
                    Dim j As Integer
                    ' The same three hosts are tried again for the download, so the package may
                    ' come from a different host than the one that reported the version.
                    For j = 2 To 4 Step 1
                        Dim nDevuelv As Long = DescargaZIP(Rutadetrabajo, xml.ExtraerValoresXML(PathXML, "HTTP" + j.ToString), VersionServer)
                        If nDevuelv <> 0 Then
                            recibi = 1
                            Exit For
                        End If

                    Next

                    If recibi = 1 Then
                        'Escribir el valor de la Nueva Version donde corresponda 
                        xml.GrabaValoresXML(PathXML, "NEWVERSION", VersionServer)
                        MsjLog = "Se descargó correctamente la versión del Servidor" + VersionServer.ToString
                        xml.EscribirLog(RutaLog, MsjLog, 2)
                        LiveUpdate = 1
                    Else

                        MsjLog = "Error: No descargó correctamente la versión del Servidor" + VersionServer.ToString
                        xml.EscribirLog(RutaLog, MsjLog, 2)

                        LiveUpdate = 0
                    End If
                End If


            Catch ex As Exception
                ' Exceptions from the folder operations, the configuration writes and the logging
                ' end up here, and no log entry is written on this path.
                LiveUpdate = 0
            End Try
        Else
            MsjLog = "No se ha podido establecer comunicacion con el Servidor"
            xml.EscribirLog(RutaLog, MsjLog, 2)
            LiveUpdate = 2
        End If

    End Function



End Class
